// The members of the server data access that RemoteDataAccessSQL overrides,
// piece by piece, each block with its piece's usings so that every type name is read as there.

// RemoteDataAccessSQL.LoadQuoteDisplayInfo.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.Common;
    using System.Data.SqlClient;
    using System.Linq;
    using System.Text;
    using System.Windows.Forms;
    using TormeVex.Quotation;
    using WeltaRia.WebCommon;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        /// <summary>The program the data access serves (Default for the client).</summary>
        public RemoteDataAccessSQLContext Context { get; set; }

        /// <summary>Saves the quote with the history action its changes call for.</summary>
        public void AddSmartQuote(clsQuotation quote, out Guid quoteHistoryID, out bool wasLikelyFirstSave, out DateTime quoteLastModified, out DateTime existingQuoteLastModified)
        {
            // Passes null as the history-action override, so the six-argument abstract overload
            // receives a HistoryAction? with no value. All four out values are exactly those that
            // override assigns, handed straight back to this caller.
            AddSmartQuote(quote, null, out quoteHistoryID, out wasLikelyFirstSave, out quoteLastModified, out existingQuoteLastModified);
        }

        /// <summary>
        /// Takes one quote ID and returns a single QuoteLimitedInfo. The BuildQuoteTree overload
        /// that takes a List&lt;Guid&gt; returns a QuoteLimitedInfoList instead, so the two share a
        /// name but not a result shape.
        /// </summary>
        public abstract ZALDETIA.IDataAccess.QuoteLimitedInfo BuildQuoteTree(Guid QuoteID, bool loadChildren);
        public abstract TwoStepCompanyData GetCompany(Guid CompanyID);
        public abstract TwoStepCompanyDataList GetCompanyList(Guid ClientID);
        /// <summary>
        /// The connection-and-transaction overload of GetTwoStepCompanyName, declared later in the
        /// class, ignores both of those arguments and returns this method's result.
        /// </summary>
        public abstract string GetTwoStepCompanyName(Guid companyID);
        /// <summary>
        /// Unlike GetTwoStepCompanyMarkupType just below, this takes a DbConnection from the
        /// caller. GetTwoStepCompanyDiscounts does the same, so both run against a connection the
        /// caller supplies.
        /// </summary>
        public abstract TwoStepCompanyMarkupPriceTypes GetTwoStepCompanyMarkupPriceType(Guid companyID, DbConnection connection);
        public abstract TwoStepCompanyMarkupTypes GetTwoStepCompanyMarkupType(Guid companyID);
        /// <summary>
        /// The parameter is named twoStepCompanyID here but companyID in the neighbouring members;
        /// every one of them is a plain Guid, so passing a client ID by mistake still compiles.
        /// </summary>
        public abstract TwoStepCompanyDiscountList GetTwoStepCompanyDiscounts(Guid twoStepCompanyID, DbConnection connection);
        public abstract bool ClientHasUserWithTwoStepSecurity(Guid clientID);
    }
}

// RemoteDataAccessSQL.GetQuoteChildren.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Data.SqlClient;
    using System.Data;
    using System.Windows.Forms;
    using TormeVex.Quotation;
    using TormeVex.Security;
    using TormeVex.Scheduling;
    using TormeVex;
    using ZALDETIA.IDataAccess;
    using WeltaRia.WebCommon;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        /// <summary>
        /// Returns a QuoteLimitedInfoList for one parent QuoteID, whereas the single-ID
        /// BuildQuoteTree returns one QuoteLimitedInfo.
        /// </summary>
        public abstract QuoteLimitedInfoList GetQuoteChildren(Guid QuoteID);
        public abstract void ClearQuoteError(Guid QuoteID);
        public abstract void UpdateReadOnlyFlag(Guid QuoteID, bool ReadOnly);
        public abstract void SetQuoteFlag(Guid QuoteID, QuoteFlags Flag, string FlagMessage);
        /// <summary>
        /// Both outputs are ref rather than out, so a caller has to assign Flag and FlagMessage
        /// before the call even when it only wants to read them. Whatever the override writes
        /// replaces both values.
        /// </summary>
        public abstract void ViewQuoteFlag(Guid QuoteID, ref QuoteFlags Flag, ref string FlagMessage);
        public abstract void ClearQuoteFlag(Guid QuoteID);
        /// <summary>
        /// The column is named by a free string, the value is typed object, and a Type travels
        /// alongside it, so the signature accepts any column and value. Conversion is left to the
        /// override, which returns a bool.
        /// </summary>
        public abstract bool SetFieldForQuote(Guid QuoteID, string columnName, object data, Type type);
        /// <summary>
        /// The table, the selection column and the selection value are all strings, even when the
        /// selection column holds another type. Only the value being written carries a Type.
        /// </summary>
        public abstract void SetFieldForTable(string TableName, string SelectCriteriaColumn, string SelectCriteriaValue, string ColumnNameToUpdate, object data, Type type);
        /// <summary>
        /// data is a ref object, so the caller passes a boxed value in, gets a boxed value back in
        /// the same variable, and unboxes it itself. The Type argument is the only hint passed
        /// about what to expect.
        /// </summary>
        public abstract bool ViewFieldForQuote(Guid QuoteID, string columnName, ref object data, Type type);
        public abstract bool SetSpecialOrderAssignment(Guid QuoteID, Guid AssignedToUserID);
        /// <summary>
        /// This overload adds OwnerUserID. A call with two Guids after QuoteID binds this one, and
        /// a call with one binds the overload above. Because all three are Guids, swapping
        /// AssignedToUserID and OwnerUserID still compiles.
        /// </summary>
        public abstract bool SetSpecialOrderAssignment(Guid QuoteID, Guid AssignedToUserID, Guid OwnerUserID);
        public abstract Guid GetSpecialOrderStatusAssignment(Guid QuoteID, int Status);
        /// <summary>
        /// Pairs with GetSpecialOrderStatusAssignment: the setter takes the same QuoteID and int
        /// Status plus the UserID that the getter returns.
        /// </summary>
        public abstract void SetSpecialOrderStatusAssignment(Guid QuoteID, int Status, Guid UserID);
        /// <summary>
        /// The save method and its type spell Calender, while the two getters spell Calendar; the
        /// names are used as declared. The save is keyed by both ID and ClientID, whereas each
        /// getter takes only one of them.
        /// </summary>
        public abstract void SaveClientShipCalenderData(Guid ID, Guid ClientID, ClientShipCalenderData data);
        public abstract ClientShipCalenderData GetClientShipCalendarData(Guid ID);
        /// <summary>
        /// Reads by ClientID, where GetClientShipCalendarData reads by the record ID; both Guids
        /// look alike to the compiler.
        /// </summary>
        public abstract ClientShipCalenderData GetClientDefaultShipCalendarData(Guid ClientID);
    }
}

// RemoteDataAccessSQL.GetClientShipData.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Collections.Concurrent;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.Common;
    using System.Data.SqlClient;
    using System.Data.SqlTypes;
    using System.Drawing;
    using System.Linq;
    using System.Security.Cryptography;
    using System.Text;
    using ZALDETIA.ApplicationConfiguration;
    using TormeVex;
    using ParadigmPlus = WeltaRia;
    using TormeVex.NameValue;
    using TormeVex.Preferences;
    using TormeVex.Security;
    using ZALDETIA.IDataAccess;
    using WeltaRia.WebCommon;
    using Point = System.Drawing.Point;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        public abstract ClientShipData GetClientShipData(Guid ID);
        public abstract ClientData GetClientData(Guid ClientID);
        /// <summary>
        /// Returns the preferences as a string. GetClientPreferences below returns a
        /// QuotingPreferences object for the same ClientID.
        /// </summary>
        public abstract string GetClientPreferencesSerialized(Guid ClientID);
        public abstract QuotingPreferences GetClientPreferences(Guid ClientID);
        /// <summary>
        /// The DiscountCodesContext argument appears again in SaveClientDiscountCodes and
        /// DeleteClientDiscountCodes, so each of these calls takes the context separately from the
        /// client.
        /// </summary>
        public abstract DiscountCodeList GetClientDiscountCodes(Guid ClientID, DiscountCodesContext eDiscountType);
        /// <summary>
        /// Takes an explicit List&lt;Guid&gt; of client IDs, where GetClientListForUser takes only
        /// the user and the manufacturer flag. Both return the WeltaRia.WebCommon list type,
        /// written with its full name.
        /// </summary>
        public abstract WeltaRia.WebCommon.UserClientDataList GetClientListForUserFromClientIDs( Guid UserID, bool Manufacturer, List<Guid> clientIDs);
        public abstract WeltaRia.WebCommon.UserClientDataList GetClientListForUser(Guid UserID, bool Manufacturer);
    }
}

// RemoteDataAccessSQL.CheckForDuplicateClients.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.SqlClient;
    using TormeVex;
    using TormeVex.Preferences;
    using TormeVex.NameValue;
    using ZALDETIA.ApplicationConfiguration;
    using ZALDETIA.IDataAccess;
    using WeltaRia.WebCommon;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        public abstract DuplicateClientList CheckForDuplicateClients(ClientData client);
        public abstract void SaveClientPreferences(Guid ClientID, QuotingPreferences oPreferences);
        public abstract void DeleteClientPreferences(Guid ClientID);
        /// <summary>
        /// Takes the same DiscountCodesContext type as GetClientDiscountCodes and
        /// DeleteClientDiscountCodes, passed beside the list rather than inside it.
        /// </summary>
        public abstract void SaveClientDiscountCodes(Guid ClientID, DiscountCodeList lCodes, DiscountCodesContext eDiscountType);
        public abstract void DeleteClientDiscountCodes(Guid ClientID, DiscountCodesContext eDiscountType);
        /// <summary>
        /// AddClientsToBrands and AddUsersToBrands below have the same shape, a Guid and a
        /// List&lt;int&gt;, so passing a user ID here or a client ID there compiles without
        /// complaint.
        /// </summary>
        public abstract void AddClientsToBrands(Guid ClientID, List<int> lBrands);
        public abstract void AddUsersToBrands(Guid UserID, List<int> lBrands);
        /// <summary>
        /// Same signature as GetAllBrands, a single ActiveBrandsOnly flag returning CPBrandList;
        /// the two differ only by name.
        /// </summary>
        public abstract TormeVex.Brands.CPBrandList GetCPBrands(bool ActiveBrandsOnly);
    }
}

// RemoteDataAccessSQL.SaveClientShipping.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using SeparationMode = TormeVex.SeparationMode;
    using System.Data;
    using System.Data.Common;
    using System.Data.SqlClient;
    using Newtonsoft.Json;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        public abstract void SaveClientShipping(WeltaRia.WebCommon.ClientShipData updateClients);
        public abstract void UpdateQuoteDirtyBit(Guid QuoteID, TormeVex.Quotation.LocalQuoteDirtyBit DirtyBit);
        /// <summary>
        /// SaveClientDiscount and SaveClientShipAddrDiscount share one shape: an owner Guid,
        /// DiscountID, PresetID, a float Discount and NewDiscountID. With four Guids in the list,
        /// swapped arguments still compile.
        /// </summary>
        public abstract void SaveClientDiscount(Guid ClientID, Guid DiscountID, Guid PresetID, float Discount, Guid NewDiscountID);
        public abstract void SaveClientShipAddrDiscount(Guid ShipID, Guid DiscountID, Guid PresetID, float Discount, Guid NewDiscountID);
        /// <summary>
        /// Takes no user or client argument, unlike GetUserClientSecurity, which is keyed by
        /// clientID.
        /// </summary>
        public abstract string GetUserSecurity();
        /// <summary>
        /// GetPKVersionID maps a version number plus a configurator to a version Guid.
        /// GetPKVersionNumber takes that Guid back to an int, and CheckForPKVersion answers with a
        /// bool for a Guid.
        /// </summary>
        public abstract Guid GetPKVersionID(int PKVersion,Guid ConfiguratorID);
        public abstract bool CheckForPKVersion(Guid VersionID);
        public abstract int GetPKVersionNumber(Guid VersionID);
        public abstract string GetUserClientSecurity(Guid clientID);
        public abstract bool UpdateProjectName(int projectID, string projectName);
        public abstract TormeVex.Quotation.ProjectConfigQuestionList LoadProjectQuestionsConfig();
        /// <summary>
        /// projectID is out, so the override has to assign it on every normal return and the
        /// caller's prior value is never read. lastServerUpdate goes in by value only.
        /// </summary>
        public abstract bool AddOrSaveProject(TormeVex.Quotation.ProjectData project, out int projectID, DateTime lastServerUpdate);
    }
}

// RemoteDataAccessSQL.GetUserEmailForOriginalUserOnQuote.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.SqlClient;
    using System.Globalization;
    using System.Text;
    using System.Linq;
    using TormeVex;
    using TormeVex.NameValue;
    using TormeVex.Quotation;
    using TormeVex.Preferences;
    using ZALDETIA.IDataAccess;
    using WeltaRia;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        public abstract string GetUserEmailForOriginalUserOnQuote(Guid QuoteID);
        /// <summary>
        /// An overload keyed by user Guid beside one keyed by UserName. A call such as
        /// GetUserEmail(null) binds the string overload, because null cannot convert to the
        /// non-nullable Guid.
        /// </summary>
        public abstract string GetUserEmail(Guid UserID);
        public abstract string GetUserEmail(string UserName);
        public abstract string GetUserName(Guid UserID);
        /// <summary>
        /// Maps a user name to a Guid. The GetUserID overload taking a Guid declares that parameter
        /// as QuoteID, so the two overloads differ in what they are keyed by as well as in type.
        /// </summary>
        public abstract Guid GetUserID(string userName);
        /// <summary>
        /// Most arguments are float, so swapping marginAmt with marginPct, or freightPct with
        /// freightAmt, compiles silently. tax1 and tax2 are double, and passing a double into a
        /// float slot does not compile without a cast.
        /// </summary>
        public abstract void SaveQuotePrefs(float marginAmt, float marginPct, double tax1, double tax2, float freightPct, float freightAmt, float laborAmt, float laborPct, bool freightTaxable, bool laborTaxable, float cpcMarginAmt, float cpcMarginPct, Quotation.MarkupTypes pricingType, string disclaimer);
        /// <summary>
        /// Takes no user argument, unlike GetClientPreferences, which is keyed by ClientID.
        /// </summary>
        public abstract QuotingPreferences GetUserPreferences();
        public abstract void SaveUserDiscountCodes(DiscountCodeList discountCodes, DiscountCodesContext discountCodesContext);
        public abstract void SendUploadQuoteLoggingInfo(UploadQuoteErrorLoggingInfo info);
        public abstract void SetQuoteStatus(Guid QuoteID, QuoteStatus status);
        /// <summary>
        /// source defaults to "Source not set" when omitted. SetLastUpdateTime(id, time) binds here
        /// because the Log overload has no default for Log. SetLastUpdateTime(id, time, true) binds
        /// that overload, and SetLastUpdateTime(id, time, "x") binds this one.
        /// </summary>
        public abstract bool SetLastUpdateTime(Guid QuoteID, DateTime LastServerUpdate, string source = "Source not set");
        public abstract void SetQuoteChangedFlag(Guid QuoteID, bool Changed);
    }
}

// RemoteDataAccessSQL.SetLastUpdateTime.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.SqlClient;
    using System.Security.Cryptography;
    using System.Text;
    using System.Windows.Forms;
    using System.Web;
    using System.Runtime.Caching;
    using System.Collections.Concurrent;
    using TormeVex;
    using ZALDETIA.UpdatePKBusinessLogic;
    using Microsoft.Win32;
    using System.Linq;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        /// <summary>
        /// Adds a required Boolean Log before the same optional source, so a call only reaches this
        /// overload by passing a bool third. The default string comes from this declaration at
        /// compile time.
        /// </summary>
        public abstract bool SetLastUpdateTime(Guid QuoteID, DateTime LastServerUpdate, Boolean Log, string source = "Source not set");
        /// <summary>
        /// Has no setter counterpart of the same name; the value is written through the
        /// SetLastUpdateTime overloads.
        /// </summary>
        public abstract DateTime GetLastUpdateTime(Guid QuoteID);
        public abstract ClientDiscountEffectiveDateList GetClientDiscountEffectiveDates(Guid clientID, Guid discountID);
        /// <summary>
        /// Takes a list of discount IDs and returns a dictionary keyed by Guid, where the overload
        /// above takes one discountID and returns a single list. A third overload taking only
        /// clientId returns a dictionary keyed by string.
        /// </summary>
        public abstract Dictionary<Guid, ClientDiscountEffectiveDateList> GetClientDiscountEffectiveDates(Guid clientID, List<Guid> discountIDs);
        public abstract ClientShipAddrDiscountEffectiveDateList GetClientShipAddrDiscountEffectiveDates(Guid clientShipAddrID, Guid discountID);
        /// <summary>
        /// This save and SaveClientDiscountEffectiveDates below both return bool and take the whole
        /// list for one owner and discount pair.
        /// </summary>
        public abstract bool SaveClientShipAddrDiscountEffectiveDates(Guid clientShipAddrID, Guid discountID, ClientShipAddrDiscountEffectiveDateList oClientShipAddrDiscountEffectiveDates);
        public abstract bool SaveClientDiscountEffectiveDates(Guid clientID, Guid discountID, ClientDiscountEffectiveDateList oClientDiscountEffectiveDates);
        public abstract DiscountEffectiveDateList GetDiscountEffectiveDates(Guid discountID);
    }
}

// RemoteDataAccessSQL.GetPresetDiscountEffectiveDates.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.SqlClient;
    using System.Transactions;
    using System.Text;
    using System.Linq;
    using TormeVex;
    using System.Data.SqlTypes;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        public abstract PresetDiscountEffectiveDateList GetPresetDiscountEffectiveDates(Guid presetDiscountID);
        /// <summary>
        /// Takes an EffectiveDate with the ClientID, so the same client can yield different
        /// DiscountInfoList results for different dates.
        /// </summary>
        public abstract DiscountInfoList GetDiscountsForClient(Guid ClientID, DateTime EffectiveDate);
        public abstract void UpdateSpecialOrderEmail(System.Guid LineItemID, System.DateTime timestamp);
        /// <summary>
        /// The status is a bool here, while UpdateSpecialOrderEmail takes a timestamp; both are
        /// keyed by LineItemID.
        /// </summary>
        public abstract void UpdateSpecialOrderOpened(System.Guid LineItemID, bool status);
        /// <summary>
        /// Takes Quotation.QuoteStatus, written with the Quotation prefix, for the quote named by
        /// QuoteID.
        /// </summary>
        public abstract void UpdateQuoteStatus(Guid QuoteID, Quotation.QuoteStatus qs);
        public abstract void SaveShippingBranch(TormeVex.ShippingBranch sb);
        public abstract TormeVex.ShippingBranch GetShippingBranch(System.Guid ID);
        /// <summary>
        /// Returns every branch without a filter. GetShippingBranchIdsForProductGroup returns only
        /// IDs, chosen by a product group name string.
        /// </summary>
        public abstract ShippingBranchList GetShippingBranches();
        public abstract List<Guid> GetShippingBranchIdsForProductGroup(string productGroupName);
        public abstract string GetShippingZoneName(Guid shippingZoneID);
    }
}

// RemoteDataAccessSQL.GetShippingZone.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Data;
    using System.Linq;
    using System.Web;
    using System.Web.Security;
    using System.Web.UI;
    using System.Web.UI.WebControls;
    using System.Web.UI.WebControls.WebParts;
    using System.Security.Cryptography;
    using TormeVex;
    using ZALDETIA.IDataAccess;
    using System.Data.SqlClient;
    using TormeVex.Scheduling;
    using TormeVex.Quotation;
    using System.Net.Http;
    using System.Data.Common;
    using System.Text;
    using TormeVex.Security;
    using System.Windows;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        public abstract ShippingZone GetShippingZone(Guid ID);
        public abstract ShippingZoneList GetShippingZoneList();
        /// <summary>
        /// Returns a DataSet, where GetShippingZoneList returns the typed ShippingZoneList.
        /// </summary>
        public abstract DataSet GetShippingZones();
        public abstract ShippingMethod GetShippingMethod(Guid ID);
        /// <summary>
        /// ClientShippingID is Guid?, so callers may pass null. The signature leaves to the
        /// override how null is read.
        /// </summary>
        public abstract ShippingMethodList GetShippingMethods(Guid? ClientShippingID, bool OnlyVisibleToConsumer);
        public abstract void DeleteShippingBranch(Guid ID);
        public abstract void DeleteShippingMethod(Guid ID);
        /// <summary>
        /// The deletes above are all keyed by Guid, while DeleteSalesTerritory and DeleteOrderType
        /// below take an int ID.
        /// </summary>
        public abstract void DeleteShippingZone(Guid ID);
        public abstract void DeleteSalesPerson(Guid ID);
        public abstract void DeletePayTerm(Guid ID);
        public abstract DataSet GetPostalCodes(string PostalCode);
        public abstract POLineItemStatusCodeList GetPOLineItemStatusCodes();
        /// <summary>
        /// Returns the same POLineItemStatusCodeList type as GetPOLineItemStatusCodes, so the two
        /// results can be passed interchangeably.
        /// </summary>
        public abstract POLineItemStatusCodeList GetPOHeaderStatusCodes();
        public abstract void SavePayTerm(PayTerms payTerm);
        public abstract void SaveSalesTerritory(SalesTerritory salesTerritory);
        public abstract void DeleteSalesTerritory(int salesTerritoryID);
        public abstract void SaveOrderType(OrderType orderType);
        public abstract void DeleteOrderType(int orderTypeID);
        public abstract void SaveBusinessSegment(BusinessSegment businessSegment);
    }
}

// RemoteDataAccessSQL.GetQuoteClientInfo.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Linq;
    using System.Collections.Generic;
    using System.Data;
    using System.Xml.Serialization;
    using System.Text;
    using System.Transactions;
    using System.Security.Cryptography;
    using System.Security.AccessControl;
    using System.Data.SqlClient;
    using Newtonsoft.Json;
    using TormeVex;
    using TormeVex.Quotation;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        public abstract ClientsStruct GetQuoteClientInfo(Guid gQuoteID);
        public abstract List<Guid> GetLineItemIDsFromLineItemMasterID(Guid LineItemMasterID);
        public abstract String GetBomXML(Guid lineItemID);
        /// <summary>
        /// Returns a LineItemIDList and also takes a ref List&lt;Guid&gt;, so results can come back
        /// through both channels. The caller's list variable has to be assigned before the call.
        /// </summary>
        public abstract LineItemIDList GetLineItemIDListForUnitConfigConversion( Guid LIMasterID, ref List<Guid> LineItemIDList);
        /// <summary>
        /// After the IDs, QuotePrice is a double and CashDeposits a decimal, followed by six bools.
        /// Reordering any two of those flags still compiles, so the argument order has to match the
        /// declaration exactly.
        /// </summary>
        public abstract bool WillQuoteExceedClientCreditLimit(Guid ClientID, Guid QuoteID, double QuotePrice, decimal CashDeposits, bool CalculateQuoteInfoOnServer, bool CheckOutstandingQuotes, bool DeductCashDeposits, bool DeductCreditMemos, bool PackingChargeInHandling, bool PackingChargeUseQuantity);
        public abstract bool IsClientOnCreditHold(Guid clientID);
        public abstract void AddHashCodeAuditRecord(Guid LineItemMasterID, string HashCode, string XML);
        /// <summary>
        /// Adds a Note string to the three-argument overload above. Calls with three arguments bind
        /// the first, and calls with four bind this one.
        /// </summary>
        public abstract void AddHashCodeAuditRecord(Guid LineItemMasterID, string HashCode, string XML, string Note);
        public abstract LineItemMasterHashCodeAuditList GetLineItemMasterHashCodes(Guid LineItemMasterID);
        /// <summary>
        /// Looks up XML by an int ID, where GetLineItemMasterHashCodes takes a LineItemMasterID
        /// Guid.
        /// </summary>
        public abstract string GetLineItemMasterHashCodeXML(int ID);
        public abstract LineItemMasterLimitedList GetLimitedLineItemMasterInfo(string QuoteNumber);
        /// <summary>
        /// Takes a view type and an int for the user's default view, and returns a single
        /// BraberenView.
        /// </summary>
        public abstract BraberenView GetDefaultBraberenView(BraberenViewTypes type, int userDefaultView);
        public abstract ProjectGridDisplayQuoteInfo GetProjectGridDisplayQuoteInfo(DisplayFieldMetaDataList metaData, Guid quoteID);
        public abstract BraberenViewDBList GetAllBraberenViews(bool includeDefinitionXML);
        public abstract BraberenViewDB GetBraberenView(int id);
        /// <summary>
        /// Returns an int, unlike the void delete and set-default calls that follow, which take the
        /// same kind of int id.
        /// </summary>
        public abstract int SaveBraberenView(BraberenViewDB view);
        public abstract void SetBraberenviewDefaultFlag(int id, BraberenViewTypes type, bool isDefault);
        public abstract void DeleteBraberenview(int id);
        public abstract bool QuoteHasMissingData(Guid QuoteID);
        public abstract void QuoteHasNoManufacturerLines(Guid gQuoteID);
        public abstract QuoteHeaderExpandableFieldList GetQuoteHeaderExpandableFields(bool InternalUser, bool EditMode);
        /// <summary>
        /// includeTitle is the only switch, so the same ID can return two string forms.
        /// </summary>
        public abstract string GetQuoteHeaderExpandableFieldValueByID(int ID, bool includeTitle);
        public abstract void DeleteQuoteHeaderExpandableField(int ID);
    }
}

// RemoteDataAccessSQL.AddLock.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using ZALDETIA.IDataAccess;
    using System.Data.SqlClient;
    using System.Data;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        /// <summary>
        /// AddLock returns a LockResult, while RemoveLock returns only bool. The parameter type is
        /// Lock in one and ZALDETIA.IDataAccess.Lock in the other.
        /// </summary>
        public abstract LockResult AddLock(Lock oLock);
        public abstract bool RemoveLock(ZALDETIA.IDataAccess.Lock oLock);
        public abstract bool UseCustomerListPriceCodesForUser(Guid UserID, bool Manufacturer);
    }
}

// RemoteDataAccessSQL.Constructor.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Collections.Generic;
    using System.Data.SqlClient;
    using System.Data.SqlTypes;
    using ZALDETIA.ApplicationConfiguration;
    using TormeVex;
    using SeparationMode = TormeVex.SeparationMode;
    using TormeVex.NameValue;
    using TormeVex.DealerVendor;
    using ZALDETIA.IDataAccess;
    using WeltaRia.WebCommon;
    using ZALDETIA.StockUnitDataAccess;
    using ZALDETIA.User;
    using ResourceSchedulingDataAccess;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        /// <summary>
        /// Abstract, so there is no shared cleanup at this level; each concrete subclass supplies
        /// all of it.
        /// </summary>
        public abstract void Dispose();
        public abstract void ClearCache();
        /// <summary>
        /// ClearCache and ClearPKCache take no arguments, so callers cannot clear a cache for just
        /// one item through them.
        /// </summary>
        public abstract void ClearPKCache();
        public abstract TokenRemotingMessageLogDisplayList GetTokenRemotingMessageLogForDisplay(BaseRemotingMessageLogSearch search);
        public abstract ExceptionRemotingMessageLogDisplayList GetExceptionRemotingMessageLogForDisplay(BaseRemotingMessageLogSearch search);
        public abstract AuditRemotingMessageLogDisplayList GetRemotingMessageLogForDisplay(AuditRemotingMessageLogSearch search);
        /// <summary>
        /// Overloaded by search class: an AuditRemotingMessageLogSearch binds the overload above
        /// and a FunctionRemotingMessageLogSearch binds this one, each with its own list type.
        /// </summary>
        public abstract FunctionRemotingMessageLogDisplayList GetRemotingMessageLogForDisplay(FunctionRemotingMessageLogSearch search);
        /// <summary>
        /// The detail lookup takes an int ID, not a search object.
        /// </summary>
        public abstract BaseRemotingMessageLogDetailDisplayList GetRemotingMessageLogDetailForDisplay(int ID);
        public abstract GuidNameList GetLimitedMachineList();
        public abstract GuidNameList GetLimitedUserList();
        public abstract void SaveDealerVendor(DealerVendorDefinition dv);
    }
}

// RemoteDataAccessSQL.DeleteBusinessSegment.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Data;
    using System.Data.SqlClient;
    using TormeVex;
    using TormeVex.Quotation;
    using ZALDETIA.IDataAccess;
    using WeltaRia;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        public abstract void DeleteBusinessSegment(int businessSegmentID);
        public abstract RapidResponseCategoryList GetRapidResponseCategories();
        public abstract RapidResponseReasonList GetRapidResponseReasons();
        public abstract RapidResponseTypeList GetRapidResponseTypes();
        public abstract void DeleteClientTaxCode(int ID);
        public abstract ClientTaxCode GetClientTaxCode(int ID);
        /// <summary>
        /// Returns an int tax code ID for a client, which fits GetClientTaxCode(int) above.
        /// </summary>
        public abstract int GetDefaultClientTaxCodeID(Guid ClientID);
        public abstract ClientTaxCodeList GetClientTaxCodes();
        /// <summary>
        /// Filters by a County string; the other overload takes no filter.
        /// </summary>
        public abstract ClientTaxCodeList GetClientTaxCodes(string County);
        public abstract float GetCustomUpchargeForClient(Guid ClientID);
        public abstract DealerCustomerPaymentTermList GetDealerCustomerPaymentTerms(Guid ClientID);
        public abstract DealerCustomerPaymentTerm GetDealerCustomerPaymentTerm(int paymentTermID);
        public abstract PayTerms GetPayTerm(Guid PayTermsID);
        /// <summary>
        /// Looks up by a code string, where GetPayTerm takes a Guid and
        /// GetPayTermsForClientShipAddress takes a ship-address Guid.
        /// </summary>
        public abstract PayTerms GetPayTermByCode(string payTermsCode);
        public abstract PayTerms GetPayTermsForClientShipAddress(Guid ClientShipAddressID);
        /// <summary>
        /// ClientID is Guid?, so GetPayTerms(null) compiles. GetSalesPeople and GetShippingMethods
        /// also take a nullable Guid.
        /// </summary>
        public abstract PayTermsList GetPayTerms(Guid? ClientID);
        /// <summary>
        /// Takes two Guids, two bools, a DateTime and an int, so the two bools, IsManufacturer and
        /// HaveQuote, can be swapped without a compile error.
        /// </summary>
        public abstract BaseQuoteHeaderAvailableData GetBaseQuoteHeaderAvailableData(Guid ClientID, Guid ClientShippingAddressID, bool IsManufacturer, bool HaveQuote, DateTime discountDate, int QuotePromotionID);
    }
}

// RemoteDataAccessSQL.SaveClientToSalesRep.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Collections.Generic;
    using System.Text;
    using System.Data;
    using System.Data.Common;
    using System.Data.SqlClient;
    using ZALDETIA.IDataAccess;
    using ZALDETIA.ApplicationConfiguration;
    using TormeVex;
    using TormeVex.NameValue;
    using TormeVex.Quotation;
    using ZALDETIA.StockUnitDataAccess;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        /// <summary>
        /// SaveClientToSalesRep, SaveClientAddrToShipMethods and SaveClientToPayTerms all take a
        /// Guid and a NameGUIDList. Only the second one is keyed by a ship ID rather than a
        /// ClientID.
        /// </summary>
        public abstract void SaveClientToSalesRep(Guid ClientID, NameGUIDList alData);
        public abstract void SaveClientAddrToShipMethods(Guid ShipID, NameGUIDList alData);
        public abstract OrderAcknowledgementTypes GetClientReportType(Guid ClientID);
        public abstract FaxDataTypes GetFaxDataType();
        public abstract Boolean SaveFaxDataToDatabase();
        /// <summary>
        /// The three charges are doubles, passed in the order manufacturer, dealer, customer, then
        /// an InstallationLineType.
        /// </summary>
        public abstract void SaveClientRecordsToProcess(Guid clientID, double dNewManufacturerCharge, double dNewDealerCharge, double dNewCustomerCharge, InstallationLineType installerType);
        public abstract void SaveFaxQueueData(FaxQueueData data);
        /// <summary>
        /// IncludeFaxData chooses whether the fax payload is part of the returned FaxQueueData.
        /// </summary>
        public abstract FaxQueueData GetFaxQueueData(Guid ID, Boolean IncludeFaxData);
        public abstract FaxQueueDataList GetFaxQueueForDisplay(Guid ParentID, FaxStatuses status);
        public abstract void SaveClientToPayTerms(Guid ClientID, NameGUIDList alData);
        public abstract string GetGroupNameForUser(System.Guid UserID);
        public abstract PKTypes GetPKType(Int32 PKVersion, System.Guid ConfiguratorID);
        /// <summary>
        /// Overloads by argument shape: (Int32, Guid) names a version number and a configurator,
        /// while a lone Guid is a VersionID.
        /// </summary>
        public abstract PKTypes GetPKType(System.Guid VersionID);
        public abstract string GetGroupName(Guid GroupID);
    }
}

// RemoteDataAccessSQL.GetSalesPerson.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.SqlClient;
    using TormeVex;
    using TormeVex.Brands;
    using System.Web.Caching;
    using System.Text;
    using System.Linq;
    using ZALDETIA.StockUnitDataAccess;
    using System.Security.Cryptography;
    using TormeVex.NameValue;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        public abstract SalesRep GetSalesPerson(Guid ID);
        /// <summary>
        /// Takes the ShippingMethod type written with its full CommonLibrary.Scheduling name.
        /// </summary>
        public abstract void SaveShippingMethod(CommonLibrary.Scheduling.ShippingMethod sm);
        public abstract string GetClientFaxNumber(Guid ClientID);
        public abstract string GetClientEmail(Guid ClientID);
        /// <summary>
        /// Takes a connection string as its first argument, where most members here take none and
        /// rely on the instance.
        /// </summary>
        public abstract string GetZALRINEXProductTypes(string paradigmPlusUserConnectionString, int zalriNexProductType);
        public abstract FaxNumberForFaxFormList GetClientFaxNumbers(Guid gClientID, Guid gClientShipAddressID, CommonLibrary.EmailAddressOptions DefaultFaxNumberOption);
        public abstract DataSet GetUserNamesAndIDs();
        /// <summary>
        /// UserIDs is a single string here, whereas GetUsersFromIDs takes a List&lt;Guid&gt;.
        /// </summary>
        public abstract ZALDETIA.User.clsUserList GetUsers(bool AllUsers, string UserIDs);
        public abstract NameGUIDList GetLicensedApplications();
        public abstract CPBrandList GetBrandLimitedInfo(int ConfiguratorType, int PKVersion);
        public abstract Dictionary<int, int> GetBrandPKVersions(int ConfiguratorType, int PKVersion);
        public abstract NomenclaturePKTestResultData GetNomenclatureTestResultData(int PKTestId);
        public abstract ZALDETIA.User.clsUserList GetUsersFromIDs(List<Guid> UserIDs);
        public abstract ZALDETIA.User.clsUserList GetAllUsers();
        public abstract DataSet GetUsersForClient(Guid ClientID);
        /// <summary>
        /// Returns a NameGUIDList with a Manufacturer flag, where GetUsersForClient returns a
        /// DataSet for the same ClientID.
        /// </summary>
        public abstract TormeVex.NameValue.NameGUIDList GetUsersForClientLimitedInfo(Guid ClientID, bool Manufacturer);
    }
}

// RemoteDataAccessSQL.SaveShippingZone.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.SqlClient;
    using System.Globalization;
    using TormeVex;
    using TormeVex.NameValue;
    using TormeVex.Quotation;
    using TormeVex.Scheduling;
    using ZALDETIA.IDataAccess;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        public abstract void SaveShippingZone(ShippingZone sz);
        public abstract void SaveClientTaxCode(ClientTaxCode taxCode);
        public abstract void SaveSalesPerson(SalesRep salesRep);
        /// <summary>
        /// The three queries that follow return codes as strings, IDs as Guids, and both as a
        /// NameGUIDList.
        /// </summary>
        public abstract List<string> GetUsersToSalesRepCodes();
        public abstract List<Guid> GetUsersToSalesRepIDs();
        public abstract NameGUIDList GetUsersToSalesRepIDsAndNames();
        /// <summary>
        /// Maps a list of sales rep IDs to user IDs, the opposite direction to
        /// GetUsersToSalesRepIDs.
        /// </summary>
        public abstract List<Guid> GetUserIDsForSalesPeople(List<Guid> SalesRepIDs);
        public abstract SalesRepList GetSalesPeople(Guid? ClientID);
    }
}

// RemoteDataAccessSQL.SaveCustomOrderVerificationFields.cs
namespace ZALDETIA.IDataAccess
{
    using TormeVex.Quotation;
    using TormeVex;
    using TormeVex.SeparationMode;
    using Newtonsoft.Json;
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.SqlClient;
    using System.Globalization;
    using TormeVex.NameValue;
    using System.Data.SqlTypes;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        public abstract int SaveCustomSetupCharge(CustomSetupCharge customSetupCharge);
        public abstract CustomSetupChargeList GetCustomSetupCharges(bool bIncludeDeleted);
        /// <summary>
        /// Adds bIncludeInactive and a list of charge types to the one-flag overload. A call with
        /// one bool binds the shorter overload.
        /// </summary>
        public abstract CustomSetupChargeList GetCustomSetupCharges(bool bIncludeDeleted, bool bIncludeInactive, List<CommonLibrary.Quotation.CustomSetupChargeType> listCustomSetupChargeTypes);
        public abstract CustomSetupCharge GetCustomSetupCharge(int CustomSetupChargeID);
        public abstract DataSet GetClientShippingForUser(Guid UserID);
        /// <summary>
        /// Adds a SortField string to the overload above; both return a DataSet for one UserID.
        /// </summary>
        public abstract DataSet GetClientShippingForUser(Guid UserID, string SortField);
        public abstract DataSet GetClientShippingDefault(Guid ClientID);
        public abstract NameGUIDList GetAllQuotesForClient(Guid ClientID);
        /// <summary>
        /// Five out values come back, an int count and four strings. The override has to assign
        /// every one of them on each normal return.
        /// </summary>
        public abstract void GetClientInformationForUserInfoFile(Guid UserID, bool IsInternalUser, bool LoadClientsOnDemand, out int ClientCount, out string ClientName, out string BillCity, out string BillState, out string BillPhone);
        public abstract int GetClientsForUserCount(Guid UserID, bool bManufacturer);
        public abstract NameGUID GetLimitedClientInfo(Guid clientID);
        /// <summary>
        /// The explicit IDataAccess.GetClientsForUser copies this result into a new ArrayList.
        /// Returning null here would make that ArrayList constructor throw ArgumentNullException,
        /// instead of handing back an empty list.
        /// </summary>
        public abstract NameGUIDList GetClientsForUser(Guid UserID, bool bManufacturer, bool DisplayIntegrationID);
    }
}

// RemoteDataAccessSQL.GetClientsForUser.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Web;
    using System.Data;
    using System.Data.SqlClient;
    using Microsoft.SqlServer.Server;
    using System.Text;
    using UserDataMgt = WeltaRia.WebCommon.UserDataMgt;
    using UserDataMgtList = WeltaRia.WebCommon.UserDataMgtList;
    using TwoStepCompanyMarkupTypes = WeltaRia.WebCommon.TwoStepCompanyMarkupTypes;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        /// <summary>
        /// Adds a ClientFilter to the three-argument form and returns the list type written with
        /// its full CommonLibrary name.
        /// </summary>
        public abstract CommonLibrary.NameValue.NameGUIDList GetClientsForUser(System.Guid UserID, bool bManufacturer, bool DisplayIntegrationID, CommonLibrary.ClientFilter filter);
        /// <summary>
        /// Returns a single Guid, unlike the list-returning GetClientsForUser overloads.
        /// </summary>
        public abstract Guid GetClientForUser(Guid UserID);
        public abstract CommonLibrary.NameValue.NameGUIDList GetClientsIntegrationIDForUser(System.Guid UserID, bool bManufacturer);
        public abstract Boolean UserIsManufacturer(System.Guid UserID);
        public abstract CommonLibrary.NameValue.NameGUIDList GetAllClientsForUser2(Guid UserID, bool bManufacturer);
        public abstract CommonLibrary.NameValue.NameGUIDList GetAllClientsForUser(System.Guid UserID, bool bManufacturer);
        /// <summary>
        /// Adds an int iSortBy to the overload above. GetAllClientsForUser2 has the same two
        /// parameters as the overload without it, under a different name.
        /// </summary>
        public abstract CommonLibrary.NameValue.NameGUIDList GetAllClientsForUser(System.Guid UserID, bool bManufacturer, int iSortBy);
        public abstract UserDataMgtList GetUsersCorrespondingTo(Guid userID, Boolean isManufacturer);
        /// <summary>
        /// filterByUserId is Guid?, so GetUsersCorrespondingTo(id, flag, null) binds this overload
        /// rather than the two-argument one.
        /// </summary>
        public abstract UserDataMgtList GetUsersCorrespondingTo(Guid userID, Boolean isManufacturer, Guid? filterByUserId);
        public abstract bool DoesUserCorrespondTo(Guid userID, bool isManufacturer, Guid lookForUserId);
        public abstract void GetMarginAmtRange(System.Guid ClientID, Guid twoStepCompanyID, out double dMinAmt, out double dMaxAmt);
        /// <summary>
        /// Both range methods take the client and the two-step company IDs and return minimum and
        /// maximum through outs, amounts in GetMarginAmtRange and percentages here.
        /// </summary>
        public abstract void GetMarginPctRange(System.Guid ClientID, Guid twoStepCompanyID, out double dMinPct, out double dMaxPct);
    }
}

// RemoteDataAccessSQL.GetSystemMarginSettings.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Collections.Generic;
    using System.Collections;
    using System.Configuration;
    using System.Text;
    using System.Data;
    using System.Data.SqlClient;
    using ZALDETIA.IDataAccess;
    using ZALDETIA.User;
    using ZALDETIA.ApplicationConfiguration;
    using TormeVex;
    using ZALDETIA.StockUnitDataAccess;
    using System.Windows.Forms;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        /// <summary>
        /// The four outs come in the order min pct, max pct, min amt, max amt.
        /// SaveSystemMarginSettings takes the same four values in the same order.
        /// </summary>
        public abstract void GetSystemMarginSettings(out double dMinPct, out double dMaxPct, out double dMinAmt, out double dMaxAmt);
        public abstract bool SaveSystemMarginSettings(double dMinPct, double dMaxPct, double dMinAmt, double dMaxAmt);
        /// <summary>
        /// UserID and MachineID are abstract read-write properties, so where the Guids are kept is
        /// decided by each subclass.
        /// </summary>
        public abstract Guid UserID { get; set; }
        public abstract Guid MachineID { get; set; }
        /// <summary>
        /// Get-only, so callers can read the stock unit data access but cannot replace it through
        /// this type.
        /// </summary>
        public abstract IStockUnitDataAccess StockUnitDataAccess { get; }
        public abstract bool RunningFromApplication { get; set; }
        public abstract bool GetUserManufacturerFlag(Guid UserID);
        public abstract DateTime GetUserLastUpdated(Guid userId);
        /// <summary>
        /// Returns IEnumerable&lt;clsUser&gt;, where the other user queries return clsUserList or a
        /// DataSet.
        /// </summary>
        public abstract IEnumerable<clsUser> GetAllUsersForSync();
        public abstract DataSet GetClientShipping(string IntegrationID);
        public abstract string GetIntegrationID(Guid clientID);
        public abstract string GetNewClientIntegrationID();
        public abstract string GetClientIntegrationID(Guid ClientID);
        public abstract string GetClientIntegrationID2(Guid ClientID);
        /// <summary>
        /// GetClientIntegrationID, GetClientIntegrationID2 and GetClientIntegrationID3 all take
        /// only a ClientID and return a string, so only the name selects which one is read.
        /// </summary>
        public abstract string GetClientIntegrationID3(Guid ClientID);
        public abstract string GetClientFieldAsString(Guid ClientID, string Field);
        /// <summary>
        /// Selects the field by an int, where GetClientFieldAsString just above selects it by a
        /// string name.
        /// </summary>
        public abstract string GetClientExtraField(Guid ClientID, int Field);
        public abstract List<string> GetClientInitials(Guid ClientID);
    }
}

// RemoteDataAccessSQL.GetChildClientIDs.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Data.SqlClient;
    using TormeVex;
    using TormeVex.NameValue;
    using TormeVex.Quotation;
    using WeltaRia;
    using ZALDETIA.RemoteDataAccess;
    using System.Collections.Generic;
    using System.Data;
    using ZALDETIA.IDataAccess;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        public abstract List<Guid> GetChildClientIDs(Guid ParentClientID);
        public abstract NameGUIDList GetParentClients(bool IsManufacturer);
        public abstract NameGUIDList GetChildClients(bool IsManufacturer);
        /// <summary>
        /// Keyed by QuoteID although it returns a user Guid. GetClientID(Guid QuoteID) below
        /// follows the same pattern.
        /// </summary>
        public abstract Guid GetUserID(Guid QuoteID);
        public abstract Guid GetClientID(Guid QuoteID);
        public abstract List<Guid> GetClientIDsByClientName(string SearchText);
        public abstract List<Guid> GetClientIDsByIntegrationID(string IntegrationID);
        /// <summary>
        /// Adds a SubClients flag to the single-argument search by name.
        /// </summary>
        public abstract List<Guid> GetClientIDsByClientName(string SearchText, bool SubClients);
        /// <summary>
        /// The string overload takes an IntegrationID and returns one Guid, whereas
        /// GetClientIDsByIntegrationID returns a list.
        /// </summary>
        public abstract Guid GetClientID(string IntegrationID);
        public abstract Guid GetIDForDefaultShippingAddress(Guid clientID);
        public abstract DataSet GetClientShipping(Guid ClientID);
        /// <summary>
        /// Adds an IntegrationID to the Guid overload. GetClientShipping(null) binds the
        /// single-string overload, because null cannot convert to Guid.
        /// </summary>
        public abstract DataSet GetClientShipping(Guid ClientID, string IntegrationID);
        public abstract DataSet GetClientShipping2(Guid ID);
        public abstract DateTime GetQuoteBookDate(Guid QuoteID);
        /// <summary>
        /// DateParameters is an array, so the number of dates passed is not fixed by the signature.
        /// </summary>
        public abstract SpecialOrderDisplayList GetSpecialOrderLines(int SpecialUnitStatus, string SearchCriteria, DateTime[] DateParameters);
    }
}

// RemoteDataAccessSQL.GetSpecialOrderLinesDynamic.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Text;
    using System.Data.SqlClient;
    using ZALDETIA.IDataAccess;
    using TormeVex;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        public abstract SpecialOrderDisplayList GetSpecialOrderLinesDynamic(int SpecialUnitStatus, string QuoteNumber, string SearchCriteria, DateTime[] DateParameters);
        /// <summary>
        /// Adds IncludeClientsTable and a ColumnsFromClientsTable string between SearchCriteria and
        /// DateParameters; the shorter overload lacks both.
        /// </summary>
        public abstract SpecialOrderDisplayList GetSpecialOrderLinesDynamic(int SpecialUnitStatus, string QuoteNumber, string SearchCriteria, bool IncludeClientsTable, string ColumnsFromClientsTable, DateTime[] DateParameters);
        public abstract SpecialOrderDisplayList GetSpecialOrderQuotesDynamic(int SpecialUnitStatus, string QuoteNumber);
        public abstract Quotation.SpecialOrderStatusList GetSpecialOrderStatuses();
        public abstract System.Data.DataSet GetClientAddressList(Guid ClientID);
        public abstract Guid GetDefaultShippingMethod(Guid ShippingID);
    }
}

// RemoteDataAccessSQL.GetQuoteIDs.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Text;
    using System.Xml.Serialization;
    using System.Security;
    using System.Data;
    using System.Data.SqlClient;
    using TormeVex;
    using ZALDETIA.IDataAccess;
    using TormeVex.NameValue;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        public abstract QuoteInfoList GetQuoteIDs();
        public abstract Guid GetConfiguratorID(ConfiguratorTypes type);
        public abstract ClientInfo GetConfiguratorClientInfo(Guid ClientID);
        /// <summary>
        /// Two Guids, a bool, a DateTime, another bool and a list of forced promotion IDs. The two
        /// bools, GetClientShippingInfo and LoadWarranties, can be swapped without a compile error.
        /// </summary>
        public abstract ClientInformationPassedToConfigurator GetClientInformationPassedToConfigurator(Guid ClientID, Guid ClientShippingID, bool GetClientShippingInfo, DateTime EffectiveDate, bool LoadWarranties, List<int> forcedPromotions);
        public abstract List<string> GetClientShippingExtraFields(Guid shippingID);
        public abstract ClientShippingInfo GetConfiguratorClientShippingInfo(Guid ShippingID);
        public abstract System.Data.DataSet GetClientBilling2(Guid ClientID);
        public abstract Clients GetClientBilling(Guid ClientID);
        public abstract void DeleteDiscountCode(Guid ID);
        public abstract void DeleteExclusionDate(int ID);
        public abstract void AddEditDiscountCode(DiscountCode discountCode);
        /// <summary>
        /// Takes the date before the int ID, while DeleteExclusionDate takes only the int.
        /// </summary>
        public abstract void AddExclusionDate(DateTime date, int ID);
        public abstract string GetDiscountCodeDescription(string Name, int BrandID);
        public abstract DiscountCodeList GetAllDiscountCodes();
        public abstract ExcludedDatesList GetAllExcludedDates();
        public abstract DataSet GetUserCompanyInfo(Guid UserID);
        public abstract void UpdateChildQuoteFlag(Guid quotationID, int childQuotesCount);
        /// <summary>
        /// All three outputs are ref, so a caller has to initialise sLineItemNumber, sLineItemDesc
        /// and isLineItemChildLine before the call.
        /// </summary>
        public abstract void GetLineItemInfo(Guid gLineItemID, ref string sLineItemNumber, ref string sLineItemDesc, ref bool isLineItemChildLine);
    }
}

// RemoteDataAccessSQL.GetPromotions.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Data.SqlClient;
    using System.Data;
    using TormeVex;
    using WeltaRia.WebCommon;
    using Newtonsoft.Json;
    using TormeVex.SeparationMode;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        public abstract PromotionList GetAllPromotions();
        public abstract Promotion GetPromotion(int PromotionID);
        public abstract ClientDataLimitedList GetPromotionClientList(int PromotionID);
        public abstract PromotionClientList GetPromotionClients(int PromotionID);
        public abstract PromotionDiscountList GetPromotionDiscounts(int PromotionID);
        public abstract PromotionClientDiscountOverrideList GetPromotionDiscountOverrides(int PromotionID);
        /// <summary>
        /// copyPromotionID is passed alongside the promotion being saved, and the result is bool.
        /// </summary>
        public abstract bool SavePromotion (Promotion promotion, int copyPromotionID);
        public abstract bool SavePromotionClients(int PromotionID, PromotionClientList PromotionClients);
        public abstract bool SavePromotionDiscounts(int PromotionID, PromotionDiscountList PromotionDiscounts);
        public abstract bool SavePromotionOverrideDiscounts(int PromotionID, PromotionClientDiscountOverrideList PromotionClientDiscountOverrides);
        public abstract bool DeletePromotion(int promotionID);
        /// <summary>
        /// The filter is passed as a raw WhereClause string.
        /// </summary>
        public abstract ClientDataLimitedList GetClientsNamesAndIntegrationIDs(string WhereClause);
    }
}

// RemoteDataAccessSQL.GetAllDealerVendors.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.SqlClient;
    using System.Text;
    using System.Net.Mime;
    using System.Transactions;
    using System.Windows.Forms;
    using System.Data.Odbc;
    using ZALDETIA.ApplicationConfiguration;
    using TormeVex.Quotation;
    using ZALDETIA.IDataAccess;
    using WeltaRia.WebCommon;
    using ZALDETIA.StockUnitDataAccess;
    using ZALDETIA.User;
    using System.Windows.Forms.VisualStyles;
    using System.Runtime.Caching;
    using System.Web.UI.WebControls;
    using TormeVex.DealerVendor;
    using TormeVex.Brands;
    using TormeVex;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        public abstract DealerVendorDefinitionList GetAllDealerVendors();
        public abstract DealerVendorDefinitionList GetVendorList();
        public abstract void SaveUserVendorSettings( TormeVex.DealerVendor.DealerVendorDefinition dealerVendor);
        public abstract string GetDealerVendorName(int VendorID);
        public abstract WeltaRia.WebCommon.PKVendorList GetActivePKVendors(bool OnlyUsingClientDB);
        /// <summary>
        /// Returns another IDataAccess for a PKVendor, so a caller can end up working through a
        /// second data access instance.
        /// </summary>
        public abstract ZALDETIA.IDataAccess.IDataAccess GetPKVendorDataAccess(WeltaRia.WebCommon.PKVendor vendor);
        public abstract Dictionary<int, Guid> GetPKVendorClientIDs(System.Guid clientID);
        /// <summary>
        /// Both vendor maps are keyed by int, the vendor ID type used by GetDealerVendorName, and
        /// hold Guids; this one starts from a client ship ID.
        /// </summary>
        public abstract Dictionary<int, Guid> GetPKVendorClientShipIDs(Guid clientShipID);
        /// <summary>
        /// Read-only collection paired with ClearOutputErrors below, so errors can only be emptied
        /// through that call.
        /// </summary>
        public abstract OutputErrorList OutputErrors { get; }
        public abstract void ClearOutputErrors();
        public abstract string GetMachineName(Guid MachineID);
        public abstract void DeleteClientShipping(Guid ID);
        public abstract CPBrandList GetAllBrands(bool ActiveBrandsOnly);
        public abstract string GetBrandName(int ConfiguratorType, int PKVersion, int BrandID);
        /// <summary>
        /// Takes the pending action to record with the hold.
        /// GetQuoteVerificationPendingActionForQuote reads that value back by QuoteID.
        /// </summary>
        public abstract void CreateQuoteVerificationHold(Guid QuoteID, Guid UserID, QuoteVerificationPendingActions PendAction);
        public abstract void CancelQuoteVerificationHold(Guid QuoteID);
        public abstract void RemoveQuoteVerificationHold(Guid QuoteID, Guid UserID);
        /// <summary>
        /// Takes a master and a minor number plus pkVersion; the verification-hold history below
        /// takes the same arguments minus pkVersion.
        /// </summary>
        public abstract void AddLineItemMasterBomUpdateHistory(Guid QuoteID, Guid LineItemID, Guid UserID, int MasterNumber, int MinorNumber, int pkVersion);
        public abstract void AddLineItemMasterVerificationHoldHistory(Guid QuoteID, Guid LineItemID, Guid UserID, int MasterNumber, int MinorNumber);
        public abstract void CompleteQuoteVerificationHold(Guid QuoteID, Guid UserID);
        public abstract void DeleteQuoteVerificationHold(Guid QuoteID);
        public abstract QuoteVerificationPendingActions GetQuoteVerificationPendingActionForQuote(Guid QuoteID);
        public abstract void SetLineItemMasterVerificationStatusFields(Guid LineItemMasterID, QuoteVerificationStatuses Status, Guid VerificationStatusModifiedUserID, Guid VerificationCompletedUserID);
        /// <summary>
        /// Line-level and quote-level versions take the same status and two user Guids, for
        /// LineItemMasterID and QuoteID respectively.
        /// </summary>
        public abstract void SetQuoteVerificationStatusFields(Guid QuoteID, QuoteVerificationStatuses Status, Guid VerificationStatusModifiedUserID, Guid VerificationCompletedUserID);
    }
}

// RemoteDataAccessSQL.GetQuoteNumber.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Text;
    using System.Data.SqlClient;
    using System.Transactions;
    using System.Data;
    using TormeVex;
    using TormeVex.Quotation;
    using ZALDETIA.ApplicationConfiguration;
    using ZALDETIA.IDataAccess;
    using TormeVex.Scheduling;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        public abstract string GetQuoteNumber(Guid QuoteID);
        /// <summary>
        /// maxNum and quoteIDsToSkip go with a projectName. The Guid overload below instead takes
        /// AddQuoteChildren.
        /// </summary>
        public abstract QuoteLimitedInfoList GetQuoteLimitedInfo(string projectName, int maxNum, List<Guid> quoteIDsToSkip);
        public abstract QuoteLimitedInfo GetQuoteLimitedInfo(Guid QuoteID, bool AddQuoteChildren);
        public abstract string GetPKVersionComment(Guid VersionID);
        public abstract bool DeleteQuote(Guid quoteID);
        public abstract bool DeleteLineItemMaster(Guid oIMid, Guid QuoteID);
        public abstract bool IsQuoteVerificationRequiredForClient(Guid ClientID);
        public abstract bool LinesNeedEngineering(Guid QuoteID, Guid LineItemMasterID);
        public abstract MarkupTypes GetClientMarkupType(Guid ClientID);
        /// <summary>
        /// oQD is ref, so the override may replace the caller's quotation object. LoadQuote(ref q)
        /// binds the single-argument overload, LoadQuote(ref q, version) this one, and
        /// LoadQuote(ref q, "number") the overload taking QuoteNumber.
        /// </summary>
        public abstract bool LoadQuote(ref clsQuotation oQD, QuoteRowSchemaVersions Version);
        public abstract bool LoadQuote(ref clsQuotation oQD);
        public abstract bool LoadQuoteWithoutLineInformation(ref clsQuotation oQD);
        /// <summary>
        /// Returns a plain int, while UpdateQuoteDirtyBit takes a LocalQuoteDirtyBit.
        /// </summary>
        public abstract int GetQuoteDirtyBit(Guid QuoteID);
    }
}

// RemoteDataAccessSQL.LoadSetupCharges.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Data;
    using System.Data.SqlClient;
    using TormeVex;
    using TormeVex.Quotation;
    using ZALDETIA.IDataAccess;
    using System.Data.Common;
    using System.Linq;
    using ZALDETIA.StockUnitDataAccess;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        public abstract HistoryEntryList LoadQuoteHistory(Guid QuoteID);
        public abstract LineItemMasterLineNumbers GetLineItemHistoryLineNumbers(Guid QuoteID);
        public abstract HistoryEntryList LoadLineItemMasterHistory(Guid quoteID, int majorNumber);
        /// <summary>
        /// The quote-level, master-level and line-level history loads narrow by QuoteID, then
        /// majorNumber, then minorNumber.
        /// </summary>
        public abstract HistoryEntryList LoadLineItemHistory(Guid QuoteID, int majorNumber, int minorNumber);
        /// <summary>
        /// Takes the clsQuotation as well as the HistoryEntry; SaveQuoteHistory below takes only
        /// the entry.
        /// </summary>
        public abstract void SaveResourceSchedulingQuoteNotesHistory(HistoryEntry he, clsQuotation oQuote);
        public abstract void SaveQuoteHistory(HistoryEntry he);
    }
}

// RemoteDataAccessSQL.UpdateOrderHolds.cs
namespace ZALDETIA.IDataAccess
{
    using TormeVex.Quotation;
    using ZALDETIA.IDataAccess;
    using System;
    using System.Data;
    using System.Data.SqlClient;
    using System.Xml.Serialization;
    using TormeVex.StockUnits;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        public abstract QuoteRelationShipList LoadParentQuotes(Guid QuoteID);
        public abstract QuoteRelationShipList LoadChildQuotes(Guid QuoteID);
        /// <summary>
        /// Returns one relationship for a specific parent and child pair; the two methods above
        /// return lists.
        /// </summary>
        public abstract QuoteRelationShip LoadChildQuote(Guid ParentQuoteID, Guid ChildQuoteID);
    }
}

// RemoteDataAccessSQL.SearchForQuote.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Data;
    using System.Data.SqlClient;
    using System.Collections.Generic;
    using System.Text;
    using TormeVex;
    using TormeVex.Quotation;
    using TormeVex.Scheduling;
    using ZALDETIA.IDataAccess;
    using ZALDETIA.User;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        public abstract QuoteSearchResultList SearchForQuote(SqlSearchParameters SearchParams);
        /// <summary>
        /// Looks the quotation up by QuoteNumber string, and oQD is ref here as in the other
        /// LoadQuote overloads.
        /// </summary>
        public abstract bool LoadQuote(ref clsQuotation oQD, string QuoteNumber);
        public abstract DateTime GetShipDate(Guid QuoteID);
        public abstract DateTime GetDateRequested(Guid QuoteID);
    }
}

// RemoteDataAccessSQL.GetOrderDate.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Data;
    using System.Data.SqlClient;
    using System.Linq;
    using TormeVex;
    using TormeVex.NameValue;
    using TormeVex.Quotation;
    using TormeVex.Security;
    using ZALDETIA.IDataAccess;
    using ZALDETIA.StockUnitDataAccess;
    using System.Security.Cryptography;
    using System.Data.SqlTypes;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        public abstract DateTime GetOrderDate(Guid QuoteID);
        public abstract string GetClientSecurityXML(Guid ParentClientID, Guid ClientID);
        public abstract void LoadLineItem(clsLineItem oLI, QuoteRowSchemaVersions quoteRowSchemaVersion);
        /// <summary>
        /// The only parameter is LimitByUser; nothing in the signature names the user.
        /// </summary>
        public abstract DataSet GetAllMessages(bool LimitByUser);
    }
}

// RemoteDataAccessSQL.GetAllDiscounts.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.SqlClient;
    using System.Globalization;
    using System.Linq;
    using System.Runtime.Caching;
    using System.Text;
    using System.Xml.Serialization;
    using ZALDETIA.IDataAccess;
    using TormeVex;
    using TormeVex.Quotation;
    using TormeVex.Scheduling;
    using TormeVex.SeparationMode;
    using System.Reflection;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        public abstract DiscountsList GetAllDiscounts();
        public abstract DataSet GetAllDiscountPresets();
        public abstract float GetPresetPercent(Guid PresetID);
        public abstract string GetPresetName(Guid PresetID);
        public abstract DataSet GetDiscountInfoForClient(Guid ClientID);
        public abstract DataSet GetDiscountInfoForClientShipAddr(Guid ShipID);
        public abstract bool LineItemMasterExists(Guid LineItemMasterID);
        public abstract ConfiguratorStruct GetPKVersion(Guid ConfiguratorID, int PKVersion);
        /// <summary>
        /// LCID is int?, so GetPKVersion(id, v, null) binds this overload explicitly. GetPKVersion2
        /// and GetNewestVersion follow the same with-and-without-LCID pattern.
        /// </summary>
        public abstract ConfiguratorStruct GetPKVersion(Guid ConfiguratorID, int PKVersion, int? LCID);
        public abstract string GetPKVersionXML(int ConfiguratorType, int PKVersion);
        public abstract List<int> GetBrandIDs(int ConfiguratorType, int PKVersion);
        /// <summary>
        /// The parameterless overload skips the ConfiguratorType and PKVersion filter.
        /// </summary>
        public abstract List<int> GetBrandIDs();
    }
}

// RemoteDataAccessSQL.SetCatalogVersionFilteringRulesEnabled.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Collections.Generic;
    using System.Xml.Serialization;
    using System.Xml.Schema;
    using System.Data;
    using System.Data.SqlClient;
    using WeltaRia.WebCommon;
    using TormeVex;
    using TormeVex.Brands;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        /// <summary>
        /// Returns bool. The abstract CatalogVersionFilteringRulesEnabled property elsewhere in the
        /// class is get-only, so this method is the setter path.
        /// </summary>
        public abstract bool SetCatalogVersionFilteringRulesEnabled(bool Enabled);
        public abstract List<int> GetVersionsByBrand(int BrandID, VersionType RuleType, bool IncludeArchivedAndPurged);
        /// <summary>
        /// Drops IncludeArchivedAndPurged from the overload above; both take a BrandID and a
        /// VersionType.
        /// </summary>
        public abstract List<int> GetVersionsByBrand(int BrandID, VersionType RuleType);
        public abstract List<int> GetBrandIDsHasPKDLLListFile();
        public abstract bool AllBandsHasPKDLLListFile();
        public abstract bool PKBrandHasDLLListFile(Guid ConfiguratorID, int PKVersion, int BrandID);
        public abstract FastSerializableDataSet GetPKArchiveInfoForBrand(int BrandID);
        public abstract PKBrandDependenciesList GetPKDependencies(int ConfiguratorType, int PKVersion, List<int> BrandsToCheck);
        public abstract ConfiguratorTypes GetConfiguratorType(Guid ConfiguratorID);
        public abstract ConfiguratorStruct GetPKVersion2(Guid ConfiguratorID, int PKVersion);
        public abstract ConfiguratorStruct GetPKVersion2(Guid ConfiguratorID, int PKVersion, int? LCID);
        /// <summary>
        /// The single-argument GetNewestVersion; the LCID overload follows in the next block.
        /// </summary>
        public abstract ConfiguratorStruct GetNewestVersion(Guid ConfiguratorID);
    }
}

// RemoteDataAccessSQL.GetNewestVersion.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using ZALDETIA.IDataAccess;
    using System.Collections.Generic;
    using ZALDETIA.UpdatePKBusinessLogic;
    using TormeVex;
    using System.Transactions;
    using System.Data;
    using System.Data.SqlClient;
    using TormeVex.Quotation;
    using System.Linq;
    using System.Data;
    using System.Data.SqlClient;
    using System.Data.SqlTypes;
    using System.Windows.Forms;
    using System.Data.SqlTypes;
    using WeltaRia;
    using ZALDETIA.User;
    using ZALDETIA.ApplicationConfiguration;
    using Newtonsoft.Json.Linq;
    using ZALDETIA.StockUnitDataAccess;
    using System.Data.Common;
    using System.Data.SqlClient;
    using System.Data.OleDb;
    using System.Web;
    using Extension = System.Object;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        public abstract ConfiguratorStruct GetNewestVersion(Guid ConfiguratorID, int? LCID);
        public abstract QuoteRowSchemaVersions GetQuoteSchemaVersion(Guid QuoteID);
        /// <summary>
        /// The Guid and string overloads of GetQuoteSchemaVersion return the same enum.
        /// </summary>
        public abstract QuoteRowSchemaVersions GetQuoteSchemaVersion(string QuoteNumber);
        public abstract Guid GetQuoteID(Guid LineItemID);
        public abstract Guid GetQuoteID(string QuoteNumber);
        /// <summary>
        /// Search by IntegrationID returns a single Guid, and QuoteIntegrationIDExists below gives
        /// a yes or no for the same string.
        /// </summary>
        public abstract Guid GetQuoteIDByIntegrationID(string IntegrationID);
        public abstract bool QuoteIntegrationIDExists(string IntegrationID);
        public abstract bool QuoteExists(Guid quoteID);
        /// <summary>
        /// QuoteExists is overloaded by Guid and QuoteNumber string, mirroring GetQuoteID.
        /// </summary>
        public abstract bool QuoteExists(string QuoteNumber);
        public abstract bool QuoteLineNumberExists(Guid quoteID, int lineNumber);
        public abstract ConfiguratorStructList GetAllConfigurators();
        public abstract ConfiguratorStructList GetAllConfigurators(int? LCID);
        public abstract ConfiguratorStructList GetAllConfigurators(bool IncludeTestPK);
        /// <summary>
        /// Overload resolution across the four GetAllConfigurators forms: GetAllConfigurators(7)
        /// binds the int? overload, GetAllConfigurators(true) the bool overload, and
        /// GetAllConfigurators(true, null) this one.
        /// </summary>
        public abstract ConfiguratorStructList GetAllConfigurators(bool IncludeTestPK, int? LCID);
        /// <summary>
        /// The wrapper near the top of the class calls this with a null overrideHistoryAction. All
        /// four out values have to be assigned by the override.
        /// </summary>
        public abstract void AddSmartQuote(clsQuotation quote, HistoryAction? overrideHistoryAction, out Guid quoteHistoryID, out bool wasLikelyFirstSave, out DateTime quoteLastModified, out DateTime existingQuoteLastModified);
    }
}

// RemoteDataAccessSQL.SaveQuote.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.SqlClient;
    using System.Runtime.Caching;
    using System.Text;
    using System.Transactions;
    using ZALDETIA.ApplicationConfiguration;
    using TormeVex;
    using TormeVex.Quotation;
    using System.Web;
    using ZALDETIA.IDataAccess;
    using Newtonsoft.Json;
    using System.Windows.Forms;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        /// <summary>
        /// Returns bool and takes a user Guid, unlike the void AddSmartQuote with four outs, which
        /// has no user argument.
        /// </summary>
        public abstract bool AddSmartQuote(clsQuotation oQD, Guid gUserID);
        public abstract bool AddSmartQuote(clsQuotation oQD, Guid gUserID, out Guid quoteHistoryID);
        public abstract bool AddQuote(clsQuotation oQD);
        /// <summary>
        /// The out quoteHistoryID overloads of AddQuote and AddSmartQuote hand back a history ID;
        /// the overloads above do not.
        /// </summary>
        public abstract bool AddQuote(clsQuotation oQD, out Guid quoteHistoryID);
    }
}

// RemoteDataAccessSQL.LoadLineItemMasterTouchQuoteTabletInformation.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Data;
    using System.Data.SqlClient;
    using TormeVex;
    using TormeVex.Quotation;
    using Microsoft.VisualBasic;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        /// <summary>
        /// Takes the categories object for a single quoteID.
        /// </summary>
        public abstract void SaveTouchQuoteProductCategories(Guid quoteID, TouchQuoteProductCategories categories );
    }
}

// RemoteDataAccessSQL.UpdateQuoteVerificationStatus.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Collections.Generic;
    using System.IO.Compression;
    using System.Data;
    using System.Data.SqlClient;
    using System.Text;
    using TormeVex;
    using ZALDETIA.IDataAccess;
    using TormeVex.NameValue;
    using TormeVex.Quotation;
    using System.IO.Compression;
    using Newtonsoft.Json;
    using System.Security.Policy;
    using System.Linq;
    using System.Security.Cryptography;
    using System.Web.Hosting;
    using Newtonsoft.Json.Converters;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        /// <summary>
        /// AddHistoryEntry lets the same status update be made with or without a history entry.
        /// </summary>
        public abstract void UpdateQuoteVerificationStatus(System.Guid QuoteID, QuoteVerificationStatuses Status, System.Guid UserID, bool AddHistoryEntry);
        public abstract QuoteVerificationStatuses GetQuoteVerificationStatus(Guid QuoteID);
        public abstract QuoteStatus GetQuoteStatus(Guid QuoteID);
        /// <summary>
        /// A connection-and-transaction overload of GetClientName later in the class ignores both
        /// of those arguments and returns this.
        /// </summary>
        public abstract string GetClientName(Guid ClientID);
        /// <summary>
        /// Named arguments differ by case across these overloads: this one declares filter, while
        /// several others declare Filter. Since C# named arguments are case-sensitive, a named call
        /// has to match the overload it targets.
        /// </summary>
        public abstract System.Data.DataSet GetAllClients(bool IsManufacturer, TormeVex.ClientFilter filter, TormeVex.NameValue.SqlSearchList searchFields);
        public abstract System.Data.DataSet GetAllClients(bool IsManufacturer, TormeVex.ClientFilter Filter, TormeVex.NameValue.SqlSearchList searchFields, bool CheckForSubAccounts, bool SearchShipAddresses);
        public abstract System.Data.DataSet GetAllClients(bool IsManufacturer, TormeVex.ClientFilter Filter, TormeVex.NameValue.SqlSearchList searchFields, bool CheckForSubAccounts);
        public abstract ActiveReportList GetAllConformanceTestActiveReports();
        public abstract System.Data.DataSet GetAllClients(bool IsManufacturer, TormeVex.ClientFilter filter);
        public abstract System.Data.DataSet GetAllClients(bool IsManufacturer, TormeVex.ClientFilter Filter, bool CheckForSubAccounts);
        public abstract System.Data.DataSet GetAllClients(bool IsManufacturer, TormeVex.ClientFilter filter, System.Guid ParentClientID);
        /// <summary>
        /// A five-argument call is told apart by its fourth argument: a Guid binds this overload
        /// with ExcludeParent, and a bool binds the overload with CheckForSubAccounts and
        /// SearchShipAddresses.
        /// </summary>
        public abstract System.Data.DataSet GetAllClients(bool IsManufacturer, TormeVex.ClientFilter filter, TormeVex.NameValue.SqlSearchList searchFields, System.Guid ParentClientID, bool ExcludeParent);
        public abstract System.Data.DataSet GetAllClients(bool IsManufacturer, TormeVex.ClientFilter filter, System.Guid ParentClientID, bool ExcludeParent);
        public abstract void ResetClientShippingDefault(System.Guid ClientID);
        /// <summary>
        /// ResetClientShippingDefault takes a ClientID, while this setter takes a shipping row ID
        /// and a flag.
        /// </summary>
        public abstract void SetClientShippingDefault(System.Guid ID, bool flag);
        public abstract JobSiteList GetJobSitesForClient(System.Guid ClientID);
        public abstract JobSite GetJobSite(System.Guid JobSiteID);
        public abstract DataSet GetAllClients(bool IsManufacturer);
        /// <summary>
        /// A third GetClientDiscountEffectiveDates overload: with only a client ID it returns a
        /// dictionary keyed by string, where the two-argument forms key by discount or return one
        /// list.
        /// </summary>
        public abstract Dictionary<string, List<ClientDiscountEffectiveDate>> GetClientDiscountEffectiveDates(Guid clientId);
        public abstract PresetDiscountEffectiveDateList GetEffectiveDatesForPresetDiscount(Guid presetId);
        public abstract ClientGroupingVersionList GetAllClientVersions(Guid groupID);
        public abstract ClientGroupingVersion GetCurrentClientVersion(Guid groupID);
        public abstract ClientGroupingVersion GetClientVersion(int versionID);
        public abstract ClientGroupingHierarchyList GetAllClientGroupingHierarchies();
        public abstract ClientGroupingForAdminList GetAllClientGroupings(bool forVendorExport, bool loadChildGroupIDs, bool loadClientIDs, int hierarchyID);
    }
}

// RemoteDataAccessSQL.SaveQuoteAttachments.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Text;
    using System.Data.SqlClient;
    using System.Data;
    using TormeVex;
    using TormeVex.Quotation;
    using ZALDETIA.ApplicationConfiguration;
    using WeltaRia;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        public abstract bool FillQuoteAttachmentData(QuoteAttachmentBase Attachment);
        public abstract void SaveWorkflowStatus(WorkflowStatusList wsl);
        public abstract void LoadWorkflowStatus(WorkflowStatusList wsl, int type);
        /// <summary>
        /// This overload takes a WorkflowGrpList and returns void. The SaveWorkflowGroup taking a
        /// WorkflowGroup returns an int, so the argument type decides the result.
        /// </summary>
        public abstract void SaveWorkflowGroup(WorkflowGrpList wgl);
        public abstract void LoadWorkflowGroup(WorkflowGrpList wgl);
    }
}

// RemoteDataAccessSQL.SaveWorkflowGroupStatuses.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Data;
    using System.Data.SqlClient;
    using ZALDETIA.IDataAccess;
    using TormeVex;
    using TormeVex.Quotation;
    using TormeVex.DealerVendor;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        /// <summary>
        /// isUndo and AddHistory are adjacent bools, so swapping them compiles.
        /// </summary>
        public abstract bool UpdateQuoteWorkflowStatus(Guid QuoteID, int WorkflowStatus, bool AddHistory, bool isUndo);
        /// <summary>
        /// wfi is ref and StatusIDs is one string, so a caller passes an initialised list that the
        /// override may fill or replace.
        /// </summary>
        public abstract void LoadWorkflowInfo(ref WorkflowInfoList wfi, string StatusIDs);
        public abstract int CountWorkflowStatusUsedByQuote(int StatusID);
        public abstract int CountWorkflowStatusUsedByGroup(int StatusID);
        public abstract void DeleteFromWorkflowGroupToWorkflowStatuses(int StatusID);
        public abstract void GetDealerVendorPOData( bool GeneratePOs, Guid QuoteID, ref DealerVendorPOList DealerPOs);
        /// <summary>
        /// Adds a caller-supplied SqlConnection to the overload above; DealerPOs is ref in both.
        /// </summary>
        public abstract void GetDealerVendorPOData( bool GeneratePOs, Guid QuoteID, ref DealerVendorPOList DealerPOs, SqlConnection pplusConn);
        public abstract WorkflowList GetAllWorkflows(bool bCustomProcess);
        /// <summary>
        /// Returns an int, as SaveTask and the WorkflowGroup form of SaveWorkflowGroup do.
        /// </summary>
        public abstract int SaveWorkflow(Workflow oWorkflow);
    }
}

// RemoteDataAccessSQL.DeleteWorkflow.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.ComponentModel;
    using System.Drawing;
    using System.Windows.Forms;
    using System.Data.SqlClient;
    using System.Data.OleDb;
    using ZALDETIA.IDataAccess;
    using TormeVex;
    using WeltaRia;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        public abstract bool DeleteWorkflow( int iWorkflowID );
        public abstract TaskList GetAllTasks( bool customProcess );
        public abstract int SaveTask( Task oTask );
        public abstract WorkflowGroupList GetAllWorkflowGroups();
        public abstract WorkflowGroup GetWorkflowGroup(int groupID);
        public abstract int SaveWorkflowGroup( WorkflowGroup oGroup);
        /// <summary>
        /// The counts by group ID and by task ID can be used before DeleteWorkflowGroup and
        /// DeleteTask.
        /// </summary>
        public abstract int GetCountTasksWithWorkflowGroup(int groupID);
        public abstract int GetCountTasksWithTaskID(int taskID);
        public abstract bool DeleteWorkflowGroup(int groupID);
        public abstract bool DeleteTask(int taskID);
        /// <summary>
        /// Takes a QuoteWFInfo to look up a Workflow; GetWorkflow takes an int ID instead.
        /// </summary>
        public abstract Workflow FindWorkflow( QuoteWFInfo oQuote );
        public abstract Workflow GetWorkflow(int workflowID);
        public abstract bool SaveQuoteWFInfo( QuoteWFInfo oQuote );
    }
}

// RemoteDataAccessSQL.SaveQuoteTasks.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.SqlClient;
    using System.Linq;
    using TormeVex;
    using TormeVex.Quotation;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        public abstract bool DeleteQuoteWFInfo(Guid quoteID);
        public abstract QuoteWFInfoList GetAllQuoteWFInfos();
    }
}

// RemoteDataAccessSQL.GetNotificationsForUser.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Data.SqlClient;
    using System.Data;
    using System.Collections.Generic;
    using System.Web;
    using TormeVex;
    using ZALDETIA.IDataAccess;
    using ZALDETIA.UpdatePKBusinessLogic;
    using ZALDETIA.StockUnitDataAccess;
    using ZALDETIA.ApplicationConfiguration;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        public abstract NotificationList GetNotificationsForUser(Guid userID, bool manufacturer);
        /// <summary>
        /// Count counterpart of GetNotificationsForUser with the same userId and manufacturer
        /// arguments.
        /// </summary>
        public abstract int GetNotificationsCountForUser(Guid userId, bool manufacturer);
        public abstract QuoteWFInfo GetQuoteWFInfo(Guid quoteID);
        /// <summary>
        /// Unavailable dates are saved and read per licenseID, with no user argument.
        /// </summary>
        public abstract bool SaveWorkflowUnavailableDates(System.Collections.Generic.List<DateTime> alDates, int licenseID);
        public abstract List<DateTime> GetWorkflowUnavailableDates(int licenseID);
        /// <summary>
        /// The frequency is passed by the caller; the response is saved separately by
        /// DealerCallBackSaveResponse.
        /// </summary>
        public abstract bool DealerCallBackNeedsQuestion(int DealerVendorID, int DealerCallBackQuestionFrequency);
        public abstract void DealerCallBackSaveResponse(int DealerVendorID, bool Response);
    }
}

// RemoteDataAccessSQL.LoadEnvironmentInfo.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.SqlClient;
    using ZALDETIA.IDataAccess;
    using TormeVex;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        /// <summary>
        /// The single parameter is a ref Guid, so a caller passes an initialised Guid that the
        /// override can overwrite.
        /// </summary>
        public abstract void LoadEnvironmentInfo(ref Guid ParadigmGuid);
        public abstract List<int> GetLicenseIDsForUser(Guid userID, string applicationName);
        public abstract int GetLicenseIDForClient(Guid clientID, string applicationName);
        /// <summary>
        /// clientID is Guid? and categoryName a string, both passed with the license filtering
        /// switches.
        /// </summary>
        public abstract InstallationCategoryList GetInstallationCategories(bool loadCharges, int licenseID, bool useLicenseFiltering, Guid? clientID, string categoryName);
        public abstract void InstallationCategoriesDelete(InstallationCategoryList deletedCategories);
        public abstract void SaveInstallationCategoryList(InstallationCategoryList installCategories);
        public abstract InstallationChargeList GetInstallationChargesAll(int licenseID, bool useLicenseFiltering, Guid? clientID, string chargeName);
        public abstract void SaveInstallationCharges(InstallationChargeList installCharges);
    }
}

// RemoteDataAccessSQL.LoadLineLevelInstallationCharges.cs
namespace ZALDETIA.IDataAccess
{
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
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        /// <summary>
        /// Runs with a SqlConnection the caller supplies.
        /// </summary>
        public abstract void LoadLineLevelInstallationCharges(clsLineItem oLI, SqlConnection pplusConn);
        public abstract List<LineItemAdditionalCharge> GetLineItemAdditionalChargesByLineItemID(Guid gLineItemID);
        public abstract bool WorkOrderPricingAdjusted(Guid LineItemID, double Price);
        /// <summary>
        /// Takes the connection as the first argument, before the int ID.
        /// </summary>
        public abstract void DeleteQuoteWarrantyInfoLineItem(SqlConnection pplusConn, int ID);
        /// <summary>
        /// Both outputs are out, so each has to be assigned by the override, whatever the bool
        /// result is.
        /// </summary>
        public abstract bool FindQuoteForWarrantyInfo(string poNumber, out Guid quoteID, out string originalWarrantyInfoOrderNumber);
        public abstract Guid FindQuoteByDesignName(string DesignName, bool SetReadOnly);
        public abstract string LoadEDIString(Guid lineItemID);
        public abstract QuoteWarrantyLineItemInfoList GetAllLinesForWarrantyInfo(Guid quoteID);
    }
}

// RemoteDataAccessSQL.AddQuoteToUserAndMachine.cs
namespace ZALDETIA.IDataAccess
{
    using TormeVex;
    using TormeVex.NameValue;
    using TormeVex.Quotation;
    using ZALDETIA.IDataAccess;
    using WeltaRia;
    using ResourceSchedulingClassLibrary;
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.SqlClient;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        public abstract void AddQuoteToUserAndMachine(Guid quoteID, DateTime quoteLastModified, Guid machineID, Guid userID);
        public abstract string GetPromotionName(int PromotionID);
        /// <summary>
        /// defaultReport is ref beside the returned dictionary, so the caller gets a default back
        /// as well as the full list.
        /// </summary>
        public abstract System.Collections.Generic.Dictionary<string, string> GetInvoiceReports(ref string defaultReport);
        public abstract string GetClientToMPInvoiceReport(Guid clientID);
        public abstract void UpdateClientToMPInvoiceReport(Guid clientID, string reportID);
        /// <summary>
        /// defaultCurrencyID is ref in the same way as defaultReport in GetInvoiceReports.
        /// </summary>
        public abstract System.Collections.Generic.Dictionary<int, string> GetCurrencies(ref int defaultCurrencyID);
    }
}

// RemoteDataAccessSQL.UpdatePricingMods.cs
namespace ZALDETIA.IDataAccess
{
    using TormeVex;
    using TormeVex.Quotation;
    using ZALDETIA.IDataAccess;
    using ZALDETIA.UpdatePKBusinessLogic;
    using Newtonsoft.Json;
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.SqlClient;
    using System.Linq;
    using System.Text;
    using System.Transactions;
    using System.Web;
    using System.Windows.Forms;
    using System.Reflection.Emit;
    using System.Net.Http;
    using System.Runtime.CompilerServices;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        public abstract bool EditQuote(clsQuotation oQD, bool DeleteMissingLines);
        public abstract bool EditQuote(clsQuotation oQD, bool DeleteMissingLines, out Guid quoteHistoryID);
        public abstract bool EditQuote(clsQuotation oQD);
        /// <summary>
        /// The four EditQuote overloads vary by DeleteMissingLines and an out quoteHistoryID; a
        /// call with only the quotation binds the one-argument form.
        /// </summary>
        public abstract bool EditQuote(clsQuotation oQD, out Guid quoteHistoryID);
        /// <summary>
        /// Takes a SqlConnection from the caller along with the list and the QuoteID.
        /// </summary>
        public abstract void SaveSetupCharges(SetupChargeList alList, System.Guid QuoteID, SqlConnection conn);
    }
}

// RemoteDataAccessSQL.FillSetupChargeRow.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using TormeVex;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.SqlClient;
    using System.Text;
    using System.Windows.Forms;
    using System.Xml;
    using System.Linq;
    using WeltaRia.WebCommon;
    using System.Globalization;
    using TormeVex.Quotation;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        public abstract void UpdateQuoteLastModified(Guid quoteID, DateTime quoteLastModified);
        public abstract String GetLineItemMasterHashCode(LineItemMasterHashCodeTypes type, Guid LineItemMasterID);
        public abstract void UpdateLineItemMasterIntegrationHashCodeToNullForQuote(Guid quoteID);
        /// <summary>
        /// SentToBackendSystem is set for all lines of a quote here;
        /// UpdateLineItemMasterSentToBackendSystem sets it for one master.
        /// </summary>
        public abstract void UpdateLineItemMasterSentToBackendSystemForQuote(Guid quoteID, bool sentToBackendSystem);
        public abstract LineItemMasterHashCode GetHashCodeEntryForLineItemMaster(Guid LineItemMasterID);
        public abstract LineItemMasterHashCodeList GetHashCodesForQuote(Guid QuoteID);
        public abstract DateTime GetServerTime();
        /// <summary>
        /// Both post methods carry a LastServerUpdate DateTime along with the quote identity.
        /// </summary>
        public abstract void PostUpdateQuoteVerificationFieldsMssage(Guid QuoteID, string QuoteNumber, Guid VerificationStatusModifiedUserID, Guid VerificationCompletedUserID, QuoteVerificationStatuses VerificationStatus, DateTime LastServerUpdate);
        public abstract void PostQuotePendingVerificationMessage(Guid QuoteID, string QuoteNumber, DateTime LastServerUpdate, Guid UserID);
        public abstract void PostQuoteVerificationCompleteMessage(clsQuotation Quote);
    }
}

// RemoteDataAccessSQL.GetAllClientGroupings.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Text;
    using TormeVex;
    using System.Data;
    using System.Data.SqlClient;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        public abstract ClientGroupingForAdminList GetAllClientGroupings();
        public abstract ClientGroupingForAdminList GetClientGroupingsForExport(Guid[] groupIDs);
        public abstract ClientGroupingForAdmin GetClientGrouping(Guid groupID, bool loadChildGroupIDs, bool loadClientIDs);
        /// <summary>
        /// versionID is int?, and forceLoadUnversionedData is a further flag. A call with three
        /// arguments binds the overload above.
        /// </summary>
        public abstract ClientGroupingForAdmin GetClientGrouping(Guid groupID, bool loadChildGroupIDs, bool loadClientIDs, int? versionID, bool forceLoadUnversionedData );
        public abstract bool DoesClientGroupingNameExist(string ClientName, string GroupType, Guid EditedGroupID);
        /// <summary>
        /// Returns an int and takes a Version plus an isImportFromFTP flag;
        /// GetClientDistributorVersion reads the version for the same backendName.
        /// </summary>
        public abstract int ImportClientDistributor(string backendName, int Version, bool isImportFromFTP);
        public abstract int GetClientDistributorVersion(string backendName);
        public abstract HashSet<string> GetEmailFromPKVendorTable();
        /// <summary>
        /// clients, groupings and hierarchyID are all ref, so each has to be assigned before the
        /// call and may come back replaced. hierarchyID is int?, so null is a legal value going in.
        /// </summary>
        public abstract void GetBrandsToClientsAndGroupings(int brandID, ref ClientsList clients, ref ClientGroupingForAdminList groupings, ref int? hierarchyID);
        public abstract void SaveBrandsToClientsAndClientGroupings(int brandID, int hierarchyID, List<Guid> ClientIDs, List<Guid> ClientGroupingIDs);
        public abstract Boolean IsClientGroupingUsedForBrandFiltering(Guid clientGroupingID);
        public abstract void SyncBrandFilteringToUsers(List<Guid> clientIDs, List<int> brandIDs);
        /// <summary>
        /// Copy methods return a DataTable. UpdateBrandVersionRulesConditionDescription takes such
        /// a table with a userName, and the centralized-filter counterpart takes one without.
        /// </summary>
        public abstract DataTable CopyBrandVersionRulesForClient(Guid clientID, List<Guid> destinationClientIDs, VersionType RuleType, bool includeInactiveRules);
        public abstract void UpdateBrandVersionRulesConditionDescription(System.Data.DataTable ruleDataTable, string userName);
        public abstract DataTable CopyCentralizedProductFilterRulesForClient(Guid clientID, List<Guid> destinationClientIDs);
        public abstract void UpdateCentralizedProductFilterRulesConditionDescription(System.Data.DataTable ruleDataTable);
    }
}

// RemoteDataAccessSQL.CreateQuoteVerificationCompleteMessage.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Xml;
    using System.IO;
    using System.Data;
    using System.Windows.Forms;
    using System.Data.SqlClient;
    using System.Text;
    using System.Transactions;
    using FENMERO.UnitConfigurationDataAccess;
    using System.Collections.Generic;
    using ZALDETIA.StockUnitDataAccess;
    using TormeVex;
    using TormeVex.Preferences;
    using System.Globalization;
    using ZALDETIA.IDataAccess;
    using TormeVex.Quotation;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        public abstract void PostDeleteQuoteMessage(Guid QuoteID, string QuoteNumber);
        public abstract void PostCancelQuoteMessage(Guid QuoteID, string QuoteNumber, System.DateTime LastServerUpdate);
        /// <summary>
        /// PostDownloadQuoteMessage is overloaded by a clsQuotation, a QuoteID, and a QuoteID with
        /// a UserQuoteNumber string.
        /// </summary>
        public abstract void PostDownloadQuoteMessage(clsQuotation oQuote);
        public abstract void PostEngineeringFinishedMessage(clsQuotation oQuote);
        public abstract void PostDownloadQuoteMessage(Guid QuoteID);
        public abstract void PostDownloadQuoteMessage(Guid QuoteID, string UserQuoteNumber);
        public abstract void PostMessageForQuote(Guid QuoteID, string Message, string MessageName, bool BackGroundProcessing, bool DisplayMessageToUser, System.Guid UserID);
        /// <summary>
        /// The ref overload with a QuoteID returns bool. The two without it return void, one of
        /// them taking LineLoadingOptions.
        /// </summary>
        public abstract bool LoadLineItemMaster(ref TormeVex.Quotation.clsLineItemMaster oIM, System.Guid QuoteID);
        public abstract void LoadLineItemMaster(ref clsLineItemMaster oIM);
        public abstract void LoadLineItemMaster(ref clsLineItemMaster lim, LineLoadingOptions loadingOptions);
        public abstract List<Guid> GetLineItemMasterIDs(Guid QuoteID);
        public abstract clsPreferencesList GetQuotePreferences(Guid QuoteID, bool AllPrefs);
        public abstract clsPreferencesList GetUserPreferencesAll();
        public abstract void SavePreferences(clsPreferencesList alPrefs);
        /// <summary>
        /// Saves a TormeVex.Favorite object and returns bool, whereas the SOAP client's
        /// SaveFavorite sends a serialization string and returns an ID.
        /// </summary>
        public abstract bool SaveFavorite(TormeVex.Favorite favorite);
        /// <summary>
        /// loadUnitConfiguration chooses whether the unit configuration is part of the returned
        /// Favorite.
        /// </summary>
        public abstract Favorite GetUserFavorite(int favoriteID, bool loadUnitConfiguration);
    }
}

// RemoteDataAccessSQL.GetFavorite.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Collections.Generic;
    using System.Text;
    using System.Data;
    using System.Data.SqlClient;
    using ZALDETIA.IDataAccess;
    using TormeVex;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        /// <summary>
        /// Adds LoadUnitDrawing to the flags of the SOAP client's GetAllUserFavorites, and returns
        /// a Favorites object instead of string serializations.
        /// </summary>
        public abstract Favorites GetAllUserFavorites(Guid userID, Boolean loadUnitConfiguration, Boolean LoadUnitDrawing);
        public abstract int GetUserFavoriteCount(Guid userID);
        public abstract Boolean DeleteFavorite(int favoriteID, Guid userID);
        /// <summary>
        /// Returns a plain Boolean, where the SOAP counterpart reports uniqueness through a ref
        /// bool beside a ReturnCodes value.
        /// </summary>
        public abstract Boolean IsFavoriteNameUnique(Guid userID, string favroiteName);
        /// <summary>
        /// Takes the local Favorites with the userID and returns a Favorites result.
        /// </summary>
        public abstract Favorites GetUserSyncFavorites(Favorites localFavorites, Guid userID);
    }
}

// RemoteDataAccessSQL.UpdateLineItemMasterSentToBackendSystem.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.Common;
    using System.Data.SqlClient;
    using System.Text;
    using System.Linq;
    using TormeVex;
    using ZALDETIA.IDataAccess;
    using WeltaRia;
    using TormeVex.Quotation;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        public abstract void UpdateLineItemMasterSentToBackendSystem(Guid lineItemMasterID, bool sentToBackendSystem);
        /// <summary>
        /// The one-argument GetVersionInfo elsewhere in the class calls this with
        /// ConfiguratorClasses.Primary, so overriding this also changes what that shorter call
        /// returns.
        /// </summary>
        public abstract ConfiguratorStruct GetVersionInfo(Guid VersionID, ConfiguratorClasses ClassToLoad);
        /// <summary>
        /// Maps an int version and a ConfiguratorTypes value to a version Guid, much as
        /// GetPKVersionID does with a configurator Guid.
        /// </summary>
        public abstract Guid GetVersionID(int PKVersion, ConfiguratorTypes type);
        public abstract bool QuoteExistsInArchive(Guid quoteID);
        /// <summary>
        /// The archive date is read by quoteID, and QuoteExistsInArchive answers the existence
        /// question separately.
        /// </summary>
        public abstract DateTime GetQuoteArchiveDate(Guid quoteID);
        public abstract List<string> GetUsersToApps(Guid UserID);
        public abstract List<string> GetGroupsToApps(Guid GroupID);
    }
}

// RemoteDataAccessSQL.SaveGroupsToApps.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.SqlClient;
    using TormeVex;
    using TormeVex.Quotation;
    using ZALDETIA.IDataAccess;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        public abstract void SaveGroupsToApps(Guid GroupID, bool BrabeRen, bool CalnoVio, bool PKTools, bool CreateNewPK, bool EMU, bool CacheManager);
        /// <summary>
        /// Six bools follow the ID in a fixed order, so swapping any two compiles. The groups
        /// version above takes the same six in the same order.
        /// </summary>
        public abstract void SaveUsersToApps(Guid UserID, bool BrabeRen, bool CalnoVio, bool PKTools, bool CreateNewPK, bool EMU, bool CacheManager);
    }
}

// RemoteDataAccessSQL.FillClientRow.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.SqlClient;
    using System.Linq;
    using System.Text;
    using TormeVex;
    using TormeVex.MessageOfTheDay;
    using ZALDETIA.IDataAccess;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        public abstract List<Guid> GetAllLineItemMasterIDs(Guid QuoteID);
        public abstract void SaveAutoProcessFlag(int ProcessFlag);
        public abstract int GetAutoProcessStatus();
        public abstract clsMessageOfTheDayList GetAllMessageOfTheDay();
        public abstract int MessageOfTheDayCount(Guid userID);
        public abstract void AddEditMessageOfTheDay(clsMessageOfTheDay MOTD);
        public abstract void GetMessageOfTheDayToApplications(clsMessageOfTheDayList MOTDList);
        public abstract void DeleteMessageOfTheDay(Guid MessageID);
        public abstract void UpdateLastMsgOfTheDayUpdated();
        /// <summary>
        /// Takes a DeferredConversion object and returns bool.
        /// </summary>
        public abstract bool HasDeferredConversionCompleted(DeferredConversion deferredConversion);
        public abstract bool HasShippingDay(Guid ShippingID);
        /// <summary>
        /// Returns a DayOfWeek for a ShippingID; HasShippingDay answers with a bool for the same
        /// ID.
        /// </summary>
        public abstract DayOfWeek GetShipDay(Guid ShippingID);
    }
}

// RemoteDataAccessSQL.FillJobSite.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Data.SqlClient;
    using System.Data;
    using System.Text.RegularExpressions;
    using System.Windows.Forms;
    using TormeVex;
    using Newtonsoft.Json;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        public abstract PKTestGroupList GetAllPKTestGroups(Guid clientID, int busSegID, string marketSegID);
        /// <summary>
        /// Adds a userID to the three-argument form.
        /// </summary>
        public abstract PKTestGroupList GetAllPKTestGroups(Guid clientID, int busSegID, string marketSegID, Guid userID);
        public abstract PKTestGroup GetPKTestGroup(string Name, Guid clientID);
        public abstract PKTestGroup GetPKTestGroup(int ID);
        public abstract bool PKGroupExists(int PKTestGroupID);
        public abstract bool PKGroupExists(string Name, Guid clientID);
        public abstract bool PKTestExists(int PKTestID);
        public abstract Guid GetClientIDFromPKGroup(int PKTestGroupID);
        /// <summary>
        /// PKTestExists and PKGroupExists are each overloaded by int ID and by Name plus clientID.
        /// </summary>
        public abstract bool PKTestExists(string Name, Guid clientID);
        public abstract int AddPKTestGroup(PKTestGroup Group);
        public abstract void DeletePKTestGroup(int ID);
        /// <summary>
        /// includePriceMods decides whether the limited list carries price modifications.
        /// </summary>
        public abstract PKTestList GetAllPKTestsLimitedInfo(int PKTestGroupID, Boolean includePriceMods);
        public abstract PKTestList GetAllPKTests(int ID);
        public abstract PKTest GetPKTest(string Name, int GroupID);
        public abstract PKTest GetPKTest(int ID);
    }
}

// RemoteDataAccessSQL.DeletePKTestPriceMods.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Data;
    using System.Data.SqlClient;
    using TormeVex;
    using System.Text;
    using TormeVex.Preferences;
    using TormeVex.PKConformanceRules;
    using System.Collections.Generic;
    using System.Transactions;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        public abstract void DeletePKTest(int ID);
        public abstract void MovePKTest(int PKTestID, int GroupID);
        public abstract int AddPKTest(PKTest Test);
        public abstract void AddEditPKTestGroupAttributes(int groupID, clsPreferencesList attributes);
        public abstract string GetTranslatedPrefsGlobalChanges(int LCID, bool isGlobalChange, Guid configuratorGuid);
        /// <summary>
        /// The Comp forms pass and return raw byte arrays, where the plain forms use
        /// clsPreferencesList.
        /// </summary>
        public abstract void AddEditPKTestGroupAttributesComp(int groupID, byte[] attributes);
        public abstract clsPreferencesList GetPKTestGroupAttributes(int groupID);
        public abstract byte[] GetPKTestGroupAttributesComp(int groupID);
        /// <summary>
        /// Takes an int?[] of test case IDs, so null entries are allowed in the array. The other
        /// overload takes a parameter object instead.
        /// </summary>
        public abstract void SavePKTestSessionTestCases(int PKTestSessionID, int?[] PKTestCaseID);
        public abstract void SavePKTestSessionTestCases(SavePKTestSessionTestCaseInputParam inputParam);
        /// <summary>
        /// Returns an int for the saved session.
        /// </summary>
        public abstract int SavePKTestSessionInformation(PKTestRunSessionInformation session);
    }
}

// RemoteDataAccessSQL.SavePKTestResultInformation.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.SqlClient;
    using System.Linq;
    using System.Text;
    using System.Web;
    using System.Xml.XPath;
    using System.Xml.Serialization;
    using TormeVex;
    using ZALDETIA.IDataAccess;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        public abstract void SavePKTestResultInformation(PKTestCaseResultsList results);
        public abstract void SavePKTestSessionClientResults(PKTestSessionClientResultList results);
        public abstract PKTestTemplate GetPKTestTemplate(int templateID);
        public abstract void SavePKTestTemplate(PKTestTemplate template);
        public abstract PKTestTemplateList GetAllPKTestTemplates(PKAutomationTemplateTypeEnum type, bool limitedInfo);
        /// <summary>
        /// Takes a Dictionary&lt;int, bool&gt; of template IDs to active flags, so several
        /// templates can be updated in one call.
        /// </summary>
        public abstract void SavePKTestTemplateActiveStatus(Dictionary<int, bool> templatesToUpdate);
    }
}

// RemoteDataAccessSQL.PKTestTemplateNameUnique.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Data;
    using System.Data.SqlClient;
    using System.Collections.Generic;
    using System.Text;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        /// <summary>
        /// Takes the id along with the name and the template type.
        /// </summary>
        public abstract bool PKTestTemplateNameUnique(string name, int id, CommonLibrary.PKAutomationTemplateTypeEnum type);
        public abstract void DeletePKTestTemplate(CommonLibrary.PKTestTemplate template);
        public abstract ZALDETIA.User.clsUserList GetLimitedUserInfoBySecurity(string security);
        public abstract DateTime GetContactLastUpdated(Guid contactID);
        public abstract CommonLibrary.ClientsStruct GetContact(Guid contactID);
        public abstract void DeleteContact(System.Guid contactID);
        /// <summary>
        /// Takes the ClientsStruct and the userID; GetContact returns the same ClientsStruct type
        /// by contactID.
        /// </summary>
        public abstract void AddContact(CommonLibrary.ClientsStruct oCD, Guid userID);
    }
}

// RemoteDataAccessSQL.AddContactPreferenceRow.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Data;
    using System.Data.SqlClient;
    using System.Diagnostics.CodeAnalysis;
    using System.Linq;
    using System.Runtime.Caching;
    using System.Security;
    using System.Text;
    using System.Timers;
    using System.Windows.Forms;
    using TormeVex;
    using ZALDETIA.IDataAccess;
    using ZALDETIA.IntegrationLog;
    using ZALDETIA.User;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        public abstract ClientsStructSearchResultList PerformContactSearch(NameValue.SqlSearchList searchList);
        /// <summary>
        /// Paging overload: currentPage, contactsPerPage, orderBy and ascending are inputs, and
        /// maxPage is ref, so it has to be initialised before the call.
        /// </summary>
        public abstract ClientsStructSearchResultList PerformContactSearch(NameValue.SqlSearchList searchList, int currentPage, int contactsPerPage, string orderBy, bool ascending, ref int maxPage);
        public abstract ServerProcessingAuditList GetAllServerProcessingAuditEntries();
        public abstract ServerProcessingAuditDetailList GetAllServerProcessingAuditDetailEntries(Guid ParentID);
        public abstract ServerProcessingAuditMessageList GetAllServerProcessingAuditMessages(Guid ParentID);
        /// <summary>
        /// The search overload takes a ServerProcessingAuditSearch; the parameterless one above has
        /// no filter.
        /// </summary>
        public abstract ServerProcessingAuditList GetAllServerProcessingAuditEntries(ServerProcessingAuditSearch search);
        public abstract ZALDETIA.IntegrationLog.IntegrationLogList GetAllIntegrationLogEntries();
    }
}

// RemoteDataAccessSQL.SyncBrandFilteringToUsers.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Collections.Concurrent;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.SqlClient;
    using ZALDETIA.IDataAccess;
    using TormeVex;
    using System.Transactions;
    using System.Windows.Forms;
    using WeltaRia;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        public abstract ClientsList GetClientsNotInSyncWithUsers(int brandID);
        public abstract void GenerateClientsToBrandRecords(List<Guid> clientList);
        /// <summary>
        /// Returns brand IDs paired with CheckState values from System.Windows.Forms.
        /// </summary>
        public abstract List<KeyValuePair<int, CheckState>> GetBrandsAllowedForClientGrouping(Guid clientGroupingID);
        public abstract int[] ImportClientGroupingHierarchies(ClientGroupingHierarchyList recordsToImport, int distributorID, bool searchOnly);
        /// <summary>
        /// Returns a Guid array; ImportClientGroupingHierarchies above returns an int array. Both
        /// take a searchOnly flag.
        /// </summary>
        public abstract Guid[] ImportClients(ClientsList recordsToImport, int distributorID, bool searchOnly);
    }
}

// RemoteDataAccessSQL.GetAllIntegrationLogEntries.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Data.SqlClient;
    using System.Data;
    using ZALDETIA.IDataAccess;
    using System.Text;
    using ZALDETIA.IntegrationLog;
    using System.Collections.Generic;
    using TormeVex;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        /// <summary>
        /// The search overload takes an IntegrationLogSearch; the parameterless overload earlier in
        /// the class has no filter.
        /// </summary>
        public abstract IntegrationLogList GetAllIntegrationLogEntries(IntegrationLogSearch search);
        public abstract ZALDETIA.IntegrationLog.IntegrationLog GetIntegrationLog(int ID);
        public abstract IntegrationLogSourceList GetIntegrationLogSources();
        public abstract void AddIntegrationLog(ZALDETIA.IntegrationLog.IntegrationLog log);
        public abstract int GetIntegrationLogTransactionID();
        public abstract int GetIntegrationSourceID(string sourceName);
        public abstract ApplicationsList GetApplications();
        public abstract SecuritySettingsList GetSecuritySettings();
        /// <summary>
        /// Takes a SecuritySettings object and a bCanUpdate flag. The string overload in the next
        /// block has three optional strings, so UpdateSecuritySettings("name") binds that one.
        /// </summary>
        public abstract void UpdateSecuritySettings(TormeVex.SecuritySettings oSecuritySettings, bool bCanUpdate);
        public abstract GroupSecuritysList GetGroupSecuritys();
        /// <summary>
        /// Takes the same bCanUpdate switch as UpdateSecuritySettings.
        /// </summary>
        public abstract void UpdateGroupSecuritys(TormeVex.GroupSecuritys oGroupSecuritys, bool bCanUpdate);
        public abstract List<string> GetUsersInGroup(Guid groupID);
        public abstract void DeleteGroup(Guid groupID);
        public abstract void DeleteSecuritySettings(string settingName);
    }
}

// RemoteDataAccessSQL.UpdateSecuritySettings.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.SqlClient;
    using System.IO;
    using System.Text;
    using System.Linq;
    using System.Xml;
    using TormeVex;
    using TormeVex.Quotation;
    using ZALDETIA.IDataAccess;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        /// <summary>
        /// newName, newShortDescription and newLongDescription default to null. A caller can name
        /// any one of them, for example newName: "x", and leave the other two null.
        /// </summary>
        public abstract void UpdateSecuritySettings(string settingName, string newName = null, string newShortDescription = null, string newLongDescription = null);
        public abstract void CleanUpDuplicateSecuritySettings();
        public abstract void UpdateEngineerFlagOnUsers(Guid GroupID);
        public abstract void UpdateGroupSecurityAndSecurityPermissions(GroupSecuritys group, SecuritySettingsList newSettings, SecuritySettingsList checkedSettings);
        public abstract bool ValidateSecuritySettings(string sName, Guid SecuritySettingID);
        public abstract bool ValidateGroups(string sName);
        /// <summary>
        /// duplicateGroupNames is out, so the override has to assign it on every normal return,
        /// beside the bool result.
        /// </summary>
        public abstract bool DuplicateGroupIntegrationID(Guid groupID, string integrationID, out List<string> duplicateGroupNames);
        /// <summary>
        /// Takes a List&lt;Guid&gt; although the parameter is named QuoteID in the singular, and
        /// returns a DataTable.
        /// </summary>
        public abstract DataTable GetAllQuote(List<Guid> QuoteID);
        public abstract bool GetPrepayStatus(Guid ClientID);
        public abstract Guid GetLineItemMasterID(Guid lineItemID);
        public abstract void LoadChildLineItemMasters(LineItemMasterList childLineItemMasters, Guid lineItemMasterID, bool loadChildrenofChild, bool respectDataLoadedFlag);
        /// <summary>
        /// The clsLineItemMaster overload reads the master from the object, where the overload
        /// above takes a target list and a Guid. Both share loadChildrenofChild and
        /// respectDataLoadedFlag.
        /// </summary>
        public abstract void LoadChildLineItemMasters(clsLineItemMaster lineItemMaster, bool loadChildrenofChild, bool respectDataLoadedFlag);
    }
}

// RemoteDataAccessSQL.LineItemMasterHasChildren.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Collections.Generic;
    using System.Data.SqlClient;
    using System.Text;
    using System.Xml;
    using TormeVex;
    using TormeVex.Quotation;
    using TormeVex.SeparationMode;
    using Newtonsoft.Json;
    using ZALDETIA.IDataAccess;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        public abstract bool LineItemMasterHasChildren(Guid lineItemMasterID);
        public abstract string GetArchiveQuoteNumber(Guid QuoteID);
        /// <summary>
        /// ThreadID is int?. The list of databases is passed in for the override to read or extend.
        /// </summary>
        public abstract bool RestoreQuoteFromArchive(string QuoteNumber, int? ThreadID, List<string> DatabasesWithStoredProcedureAlreadyGenerated);
    }
}

// RemoteDataAccessSQL.GenerateRestorationStoredProcedure.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Data;
    using System.Data.SqlClient;
    using System.Configuration;
    using System.Globalization;
    using System.Runtime.Caching;
    using System.Text;
    using System.Transactions;
    using System.Xml;
    using Newtonsoft.Json;
    using ZALDETIA.IDataAccess;
    using TormeVex;
    using SeparationMode = TormeVex.SeparationMode;
    using ZALDETIA.ApplicationConfiguration;
    using System.Data.SqlTypes;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        public abstract bool IsUsedCreditMemoType(Guid CreditMemoTypeID);
        public abstract bool SaveCreditMemoType(TormeVex.CreditMemoType creditMemoType);
        public abstract bool DeleteCreditMemoType(Guid creditMemoTypeID);
        public abstract DataTable GetAllCreditMemoType(bool IncludeNew);
        /// <summary>
        /// The parameterless overload drops IncludeNew.
        /// </summary>
        public abstract DataTable GetAllCreditMemoType();
        public abstract TormeVex.CreditMemoType GetCreditMemoType(Guid CreditMemoTypeID);
        /// <summary>
        /// Takes a scheduler database location string with the POID.
        /// </summary>
        public abstract Guid GetVendorID(Guid POID, string schedulerDataBaseLocation);
    }
}

// RemoteDataAccessSQL.GetVendorEmail.cs
namespace ZALDETIA.IDataAccess
{
    using TormeVex;
    using TormeVex.CentralizedProductFiltering;
    using TormeVex.Inventory;
    using ZALDETIA.IDataAccess;
    using System;
    using System.Data;
    using System.Data.SqlClient;
    using System.Linq;
    using System.Text;
    using System.Xml;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        /// <summary>
        /// GetVendorEmail and GetVendorFaxNumber take an inventory database location string beside
        /// the VendorID.
        /// </summary>
        public abstract string GetVendorEmail(Guid VendorID, string invDataBaseLocation);
        public abstract string GetVendorFaxNumber(Guid VendorID, string invDataBaseLocation);
        public abstract VendorLimitedInfoList GetAllVendorsLimitedInfo();
        /// <summary>
        /// clientID and brandID are both nullable, and clientGroupings is a list, so any mix of the
        /// three can be passed.
        /// </summary>
        public abstract CentralizedProductFilterRuleSets LoadCentralizedProductFilterSets(Guid? clientID, ClientGroupingList clientGroupings, int? brandID);
        public abstract Guid GetClientIDForInvoice(Guid InvoiceID);
        public abstract int GetInvoiceMethod(Guid ClientID);
        public abstract Guid GetDefaultPayTerms(Guid ClientID);
        public abstract String GetShippingMethodName(Guid shippingMethodID);
        public abstract Guid GetDefaultShippingMethods(Guid ClientID);
    }
}

// RemoteDataAccessSQL.ImportClientGroupings.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Runtime.InteropServices;
    using System.Text;
    using System.Windows.Forms;
    using System.Data;
    using System.Data.SqlClient;
    using System.Data.Sql;
    using System.Security.Principal;
    using System.Transactions;
    using System.Security.Cryptography;
    using System.Runtime.Caching;
    using TormeVex;
    using ZALDETIA.IDataAccess;
    using ZALDETIA.StockUnitDataAccess;
    using System.Data.OleDb;
    using ZALDETIA.ApplicationConfiguration;
    using ZALDETIA.UpdatePKBusinessLogic;
    using Newtonsoft.Json;
    using System.Net.Http;
    using System.Web;
    using System.Net.Http.Headers;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        /// <summary>
        /// updateTimestamps and a change-details object go with the records; the result is a Guid
        /// array.
        /// </summary>
        public abstract System.Guid[] ImportClientGroupings(ClientGroupingForAdminList recordsToImport, int distributorID, bool updateTimestamps, ClientGroupingChangeUserDetails oClientGroupingChangeUserDetails);
        public abstract void UpdateUserLastUpdatedForClients(Guid[] clientIDs);
        public abstract void UpdateUserLastUpdatedForClientGrouping(Guid clientGroupingID);
    }
}

// RemoteDataAccessSQL.HaveDescriptionColumn.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Data.SqlClient;
    using System.Web;
    using System.Data;
    using System.Linq;
    using TormeVex;
    using TormeVex.StockUnits;
    using TormeVex.Quotation;
    using ZALDETIA.IDataAccess;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        /// <summary>
        /// A SaveQuoteCertification overload taking a string certification and a quoteID exists
        /// further down. The clsQuotation and string first arguments decide which one binds, and
        /// both take a SqlConnection.
        /// </summary>
        public abstract void SaveQuoteCertification(clsQuotation oQuote, SqlConnection pplusConn);
        public abstract void SaveQuoteNotes(Guid quoteID, string quoteNotes);
    }
}

// RemoteDataAccessSQL.DeleteQuoteTotalLinePKAttributes.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Collections;
    using System.Data;
    using System.Data.SqlClient;
    using TormeVex;
    using TormeVex.Quotation;
    using TormeVex.NameValue;
    using ZALDETIA.IDataAccess;
    using ZALDETIA.StockUnitDataAccess;
    using Newtonsoft.Json;
    using System.Linq;
    using System.Reflection.Emit;
    using System.Xml.Serialization;
    using System.Data.OleDb;
    using System.Web.UI.WebControls;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        /// <summary>
        /// SaveQuoteOrderAck uses the same string, Guid and connection shape as the string form of
        /// SaveQuoteCertification.
        /// </summary>
        public abstract void SaveQuoteOrderAck(string orderAck, Guid quoteID, SqlConnection pplusConn);
        public abstract void SaveQuoteCertification(string certification, Guid quoteID, SqlConnection pplusConn);
    }
}

// RemoteDataAccessSQL.SaveLineItemsTaxes.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Text;
    using System.Data.SqlClient;
    using System.Transactions;
    using System.Runtime.Caching;
    using TormeVex;
    using TormeVex.Quotation;
    using ZALDETIA.IDataAccess;
    using ZALDETIA.RemoteDataAccessSQL;
    using ZALDETIA.StockUnitDataAccess;
    using FENMERO.UnitConfigurationDataAccess;

    public abstract partial class ARemoteDataAccessSQL
    {
        public abstract byte[] LoadUnitConfigHash(string hashCode, int checkDigit);
        /// <summary>
        /// checkAttributeXML is an extra switch, which UnitDrawingHashExists does not take; both
        /// pair a hashCode with a checkDigit.
        /// </summary>
        public abstract bool UnitHashExists( string hashCode, int checkDigit, bool checkAttributeXML);
        public abstract bool UnitDrawingHashExists(string hashCode, int checkDigit);
    }
}

// RemoteDataAccessSQL.SavePOLineItem.cs
namespace ZALDETIA.IDataAccess
{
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
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        public abstract bool UpdateUserRecentQuotesTable(Guid gQuoteID, Guid gUserID);
        public abstract BusinessSegmentList GetBusinessSegmentsForUser(Guid UserID);
        public abstract BusinessSegmentList GetBusinessSegments(string Code);
        public abstract OrderTypeList GetOrderTypes();
        public abstract TaxCodeBillingList GetTaxCodeBillingList(Guid ClientID);
        public abstract TaxCodeBilling GetTaxCodeBilling(int iTaxCodeID);
        public abstract DataSet GetTaxCodeSchedule(int iTaxCodeID);
        /// <summary>
        /// Adds an EffectiveDate to the single-ID overload above.
        /// </summary>
        public abstract DataSet GetTaxCodeSchedule(int iTaxCodeID, DateTime EffectiveDate);
        public abstract DataSet GetTaxCodeGroup(int iTaxCodeID);
        public abstract int GetSalesRepWindowStore(System.Guid SalesRepID);
        public abstract ColorCodeList GetColorCodes(string ColorCodeType, string Field, string SearchString);
        /// <summary>
        /// Six bools after none other, so every call has to follow the declared order OnlyActive,
        /// OnCreditMemo, OnReturns, OnOrderEntry, OnService, AllowDeleted.
        /// </summary>
        public abstract ReasonCodeList GetReasonCodes(bool OnlyActive, bool OnCreditMemo, bool OnReturns, bool OnOrderEntry, bool OnService, bool AllowDeleted);
    }
}

// RemoteDataAccessSQL.SaveReasonCodes.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.SqlClient;
    using System.Data.SqlTypes;
    using System.ComponentModel.Design.Serialization;
    using TormeVex;
    using ZALDETIA.IDataAccess;
    using ZALDETIA.ApplicationConfiguration;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        public abstract void SaveReasonCodes(ReasonCodeList oRCL);
        public abstract int GetNextReasonCodeID();
        public abstract ResponsibilityCodeList GetResponsibilityCodes();
        public abstract DataSet SumOfLineItems(Guid oQuoteID, Quotation.ChildQuoteTypes eType);
        /// <summary>
        /// A list of ChildQuoteTypes in place of the single eType of the overload above.
        /// </summary>
        public abstract DataSet SumOfLineItems(Guid oQuoteID, List<Quotation.ChildQuoteTypes> TypesList);
        public abstract int QuoteChildCountByChildType(Guid oQuoteID, Quotation.ChildQuoteTypes eType);
        public abstract InstallerList GetAllInstallers();
        public abstract DataSet GetInstallerClientList(Guid InstallerID);
        public abstract List<Guid> GetAllClientInstallersClientIDs();
        public abstract bool GetWhetherClientAssociatedWithInstaller(Guid gClientID);
        public abstract ClientInstallersList GetInstallerClientCharges(Guid gClientID);
        public abstract void SaveInstaller(Installer InstallerToSave);
        public abstract void SaveClientsToInstallers(Guid InstallerID, DataSet dsSaveData);
        public abstract void DeleteInstaller(Guid InstallerID);
        public abstract int GetClientInstallation(Guid ClientID);
        public abstract ClientOrderIntegrationData GetClientOrderIntegrationData(Guid clientID);
        public abstract DataSet GetDataSetFromQuery(string SqlQuery);
        /// <summary>
        /// Adds a CommandType, a System.Data enum, to the single-string overload.
        /// </summary>
        public abstract DataSet GetDataSetFromQuery(string SqlQuery, CommandType eType);
        /// <summary>
        /// Takes a procedure name string and an int license ID.
        /// </summary>
        public abstract DataSet GetDataSetFromLicensedProcedure(string procedure, int iLicenseID);
        public abstract ClientsLockup GetClientsLockup(Guid gClientID);
        public abstract void SaveClientsLockup(ClientsLockup oCL);
        public abstract DataSet GetAllValidClientsLockup();
    }
}

// RemoteDataAccessSQL.GetServiceOrders.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Data;
    using System.Net.Cache;
    using System.Net.NetworkInformation;
    using System.Text;
    using System.Security.Cryptography;
    using System.Security.AccessControl;
    using System.Data.SqlClient;
    using System.Runtime.CompilerServices;
    using TormeVex;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        public abstract ServiceOrderList GetServiceOrders(Guid gClientID);
    }
}

// RemoteDataAccessSQL.GetClientsToBrands.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Data;
    using System.Data.SqlClient;
    using TormeVex;
    using TormeVex.Brands;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        /// <summary>
        /// ClientID is Guid?, so it can be null while UserID is always a value.
        /// </summary>
        public abstract List<int> GetBrandsAllowed(BrandFilterType BrandFilter, Guid UserID, Guid? ClientID, bool ActiveBrandsOnly);
        public abstract List<VersionFilterRuleForAdmin> LoadBrandVersionFilterRulesForBrand(int BrandID, VersionType RuleType);
        public abstract VersionFilterRule LoadBrandVersionFilterRule(int RuleID, bool AllClients);
        public abstract int SaveBrandVersionFilterRule(VersionFilterRule oRule, VersionFilterRuleForAdmin oAdminRule, int BrandID, string UserName);
        public abstract void DeleteBrandVersionFilterRule(int RuleID, string UserName);
        public abstract void MarkPKBrandVersionsForPurging();
        public abstract PKBrandDependenciesList GetPKVersionsForPurge(List<int> versionsToCheck, bool brandSpecific);
        /// <summary>
        /// ID is Guid? and is read according to eType.
        /// </summary>
        public abstract List<VersionFilterRuleForStoreView> LoadBrandVersionFilterRulesForClient(CatalogVersionFilterRulesSearchType eType, Guid? ID, bool bIncludeInactiveRule);
        public abstract List<Guid> GetBrandVersionFilterRuleClients(int RuleID);
        public abstract List<Guid> GetBrandVersionFilterRuleClientGroupings(int RuleID);
        public abstract VersionFilterRuleList GetBrandVersionFilteringRules(Guid ClientID, VersionType RuleType);
        public abstract VersionFilterRuleList GetAvailableBrandVersionsByClient(Guid clientID, int brandID, int PKVersion);
    }
}

// RemoteDataAccessSQL.SaveCentralizedProductFilterRule.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Data.SqlClient;
    using System.Data;
    using TormeVex.CentralizedProductFiltering;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        /// <summary>
        /// RuleOrder is out, so it is assigned by the override beside the int result.
        /// </summary>
        public abstract int SaveCentralizedProductFilterRule(CentralizedProductFilterRule oRule, CentralizedProductFilterRuleForAdmin oAdminRule, int BrandID, out int RuleOrder);
        public abstract void DeleteCentralizedProductFilterRule(int RuleID);
        public abstract void UpdateCentralizedProductFilterRuleOrder(int ruleID, int ruleOrder);
    }
}

// RemoteDataAccessSQL.UpdateClientLastPricingUpdate.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Data;
    using System.Data.SqlClient;
    using System.Drawing;
    using System.IO;
    using System.Linq;
    using System.Text;
    using System.Windows.Forms;
    using ZALDETIA.ApplicationConfiguration;
    using TormeVex;
    using TormeVex.NameValue;
    using ZALDETIA.IDataAccess;
    using ZALDETIA.UpdatePKBusinessLogic;
    using Newtonsoft.Json;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        public abstract void UpdateClientLastPricingUpdate(int PromotionID, List<Guid> SpecifiedClients);
        public abstract bool PromotionsOutOfDate(Guid ClientID, DateTime LastCheckedDate, DateTime CurrentDate);
        public abstract QuoteWithReleasableScreensList GetQuotesWithReleasableScreens(Int32 ReleaseScreensOption);
        /// <summary>
        /// Takes a list of quote IDs plus a bool, a ShipDate, a UserID and shipping instructions,
        /// all applied to the whole list.
        /// </summary>
        public abstract bool ReleaseDelayedReleaseScreenLinesForQuotes(List<Guid> QuoteIDs, bool MarkAsReadyForRelease, DateTime ShipDate, Guid UserID, string ShippingInstructions);
        public abstract void UpdateLastQuoteHeaderChange(Guid QuoteID);
        public abstract string LoadSupportData(string appPath, System.Guid tableID);
        public abstract List<string> RetreiveSupportFileList(Guid userID);
        public abstract bool SendEmailMessage(Guid quoteID, String subject, String emailAddress, String fromEmail, string emailMessage);
        /// <summary>
        /// The four-string overload has no quote. The five-argument overload above starts with a
        /// Guid quoteID, so the first argument's type decides the binding.
        /// </summary>
        public abstract bool SendEmailMessage(String emailTo, String emailFrom, String emailSubject, string emailMessage);
        public abstract bool GetClientGroupsIntegration(Guid ClientID);
        public abstract List<String> GetArchiveUsers(ArchiveLogViewSource source);
        /// <summary>
        /// ArchiveLogViewSource is passed with each archive query, including GetArchiveUsers.
        /// </summary>
        public abstract ArchiveApplicationErrorList GetArchiveApplicationErrors(ArchiveLogSearch search, ArchiveLogViewSource source);
        public abstract ArchiveDMOAutomationErrorList GetArchiveDMOAutomationErrors(ArchiveLogSearch search, ArchiveLogViewSource source);
        public abstract TouchTime GetTouchTime(Int32 ID);
    }
}

// RemoteDataAccessSQL.UpdateUserLastUpdatedForClientGrouping.cs
namespace ZALDETIA.IDataAccess
{
    using TormeVex.Quotation;
    using ZALDETIA.IDataAccess;
    using ZALDETIA.UpdatePKBusinessLogic;
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.SqlClient;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        public abstract Dictionary<Guid, string> GetCustomClientGroups();
        public abstract Dictionary<Guid, List<Guid>> GetClientGroupingsToClientGroupings();
        public abstract Dictionary<Guid, List<Guid>> GetClientsToClientGroupings();
        public abstract int AddNewClientGroupVersion(Guid GroupID);
        public abstract void AddClientGroupingToCustomGroup(List<Guid> ChildIDs, Guid ParentID);
        /// <summary>
        /// The VersionID overloads of AddClientGroupingToCustomGroup and AddClientToCustomGroup add
        /// an int to the two-argument forms.
        /// </summary>
        public abstract void AddClientGroupingToCustomGroup(List<Guid> ChildIDs, Guid ParentID, int VersionID);
        public abstract void DeleteClientGroupingToCustomGroup(Guid ParentID);
        public abstract void DeleteClientToCustomGroup(Guid GroupID);
        public abstract void AddClientToCustomGroup(List<Guid> ClientIDs, Guid GroupID);
        public abstract void AddClientToCustomGroup(List<Guid> ClientIDs, Guid GroupID, int VersionID);
        /// <summary>
        /// Seven arguments, three of them string names and two integration IDs. IntegrationID and
        /// IntegrationID2 are adjacent strings, so swapping them compiles; UpdateClientGroupValues
        /// below has the same order.
        /// </summary>
        public abstract bool AddCustomGroupToClientGroupings(Guid GroupID, string GroupBackendName, string GroupType, bool ExcludeFromVendorExport, int GroupHierarchyID, string IntegrationID, string IntegrationID2);
        public abstract void UpdateClientGroupValues(Guid GroupID, string GroupBackendName, string GroupType, bool ExcludeFromVendorExport, int GroupHierarchyID, string IntegrationID, string IntegrationID2);
        public abstract void DeleteCustomClientGroup(Guid GroupID);
        public abstract bool HasActiveClientGroupings();
        /// <summary>
        /// Both the result and DefaultValue are int?, so null can go in and come out.
        /// </summary>
        public abstract int? GetLockPricesForXDaysFromQuoteCreation(Guid ClientID, int? DefaultValue);
        /// <summary>
        /// The default is a non-nullable DateTime here, unlike the int? default above.
        /// </summary>
        public abstract DateTime GetPriceLockClearDate(Guid ClientID, DateTime DefaultValue);
        public abstract string GetQuoteErrorMessage(Guid QuoteID);
        public abstract LineItemMasterList GetAllLineItemMasters(Guid QuoteID);
        /// <summary>
        /// Adds LineLoadingOptions, written with its full ZALDETIA.IDataAccess name.
        /// </summary>
        public abstract LineItemMasterList GetAllLineItemMasters(Guid quoteID, ZALDETIA.IDataAccess.LineLoadingOptions loadingOptions);
    }
}

// RemoteDataAccessSQL.GetAllWarrantyLengths.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Collections.Generic;
    using System.Runtime.InteropServices;
    using System.Windows.Forms;
    using System.Data;
    using System.Data.SqlClient;
    using TormeVex;
    using TormeVex.Quotation;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        public abstract WarrantyLengthList GetAllWarrantyLengths();
        public abstract WarrantyLengthList GetWarrantyLengthsForWarranty(int WarrantyID);
        public abstract int UpdateWarranty(Warranty warranty);
        /// <summary>
        /// UpdateWarranty and UpdateWarrantyLength return an int; the deletes below take int IDs.
        /// </summary>
        public abstract int UpdateWarrantyLength(WarrantyLength warrantyLength);
        public abstract void DeleteWarranty(int WarrantyID);
        public abstract void DeleteWarrantyLength(int WarrantyLengthID);
        public abstract List<int> GetClientsToWarranties(System.Guid ClientID);
        public abstract List<string> GetIntegrationGroups();
        public abstract ProductTypeList GetProductTypes();
        public abstract void DeleteProductType(int ProductTypeID);
        public abstract void SaveProductType(ProductType ProductType);
        public abstract SalesTerritoryList GetSalesTerritories();
        public abstract TemplateInfo GetTemplateInfo(int templateID);
        /// <summary>
        /// Returns an int for the payment saved against the quote.
        /// </summary>
        public abstract int SaveQuotePayment(Guid gQuoteID, QuotePayment oPayment);
        public abstract QuotePaymentList GetQuotePaymentsToRefundForClient(Guid clientID);
    }
}

// RemoteDataAccessSQL.GetQBMSAccounts.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Collections.Generic;
    using System.Collections;
    using System.ComponentModel.Design;
    using System.Data;
    using System.Data.SqlClient;
    using System.Data.SqlTypes;
    using System.Linq;
    using System.Windows.Forms;
    using System.Security.Cryptography;
    using System.Text;
    using WeltaRia.WebCommon;
    using WeltaRia.WebCommon.Encryption;
    using TormeVex;
    using TormeVex.Quotation;
    using TormeVex.StockUnits;
    using ZALDETIA.ApplicationConfiguration;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        public abstract TormeVex.QBMSAccountList GetQBMSAccounts();
        public abstract void SaveQBMSAccount(TormeVex.QBMSAccount oAccount);
        public abstract string GetQBMSConnectionTicketForClient(Guid gClientID);
        /// <summary>
        /// Takes two search strings, a parent-only flag and a Guid restriction.
        /// </summary>
        public abstract ClientSearchInformationList GetAllClientIDsNamesIIDs(string IntegrationIDSearchString, string NameSearchString, bool OnlyParentClients, Guid RestrictByParentClient);
        public abstract ClientSearchInformationList GetClientSearchResults(ClientSearchOptions oCSO);
        public abstract bool AreParentChildClientRelationshipsUsed();
        /// <summary>
        /// Both direction flags go with one clientID.
        /// </summary>
        public abstract bool ClientRelationshipExists(Guid clientID, bool checkForParent, bool checkForChildren);
        public abstract TormeVex.HeldItemTypeList GetHeldItemTypes();
        public abstract bool SaveHeldItemTypes(TormeVex.HeldItemTypeList lHeldItems);
        /// <summary>
        /// Two outs, an int timespan and a delivery method, both assigned by the override.
        /// </summary>
        public abstract void GetClientRetentionDefaults(Guid gClientID, out int iRetentionBillDateTimespan, out HeldItemDeliveryMethods eDeliveryMethod);
        public abstract float GetDefaultRetentionPct(Guid gClientID);
        public abstract bool DoesClientRequireRetention(Guid gClientID);
        public abstract bool DoesOrderTypeRequireRetention(int iOrderTypeID);
        public abstract ClientDataList GetClientListForContactInfo(ClientsStruct ContactInfo);
    }
}

// RemoteDataAccessSQL.GetLocalizations.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Collections.Generic;
    using System.Windows.Forms;
    using System.Data.SqlClient;
    using System.Data;
    using WeltaRia.WebCommon;
    using TormeVex;
    using Newtonsoft.Json;
    using Newtonsoft.Json.Linq;
    using TormeVex.Scheduling;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        public abstract FENMEROCultureList GetLocalizations();
        public abstract bool QuoteTaskHasAppointments(int taskID);
        public abstract Guid GetSalesRepID(string SalesRepCode);
        public abstract string GetNextChildQuoteNumber(Guid gQuoteID);
        public abstract void UpdateTerminalServerLoginFlag(Guid userID, bool terminalLogin);
        public abstract DeferredConversionDataList GetDeferredConversionData();
        /// <summary>
        /// Takes the quote, machine and user Guids with a ScheduledStatus.
        /// </summary>
        public abstract void ScanQuoteAsComplete( Guid quoteID, Guid machineID, Guid userID, ScheduledStatus manufacturingStatus );
        public abstract bool ActivePKVendorsExist(bool OnlyUsingClientDB);
        public abstract ClientToPKVendorClientDataList GetClientToPKVendorClientData(Guid ClientID);
        public abstract void SaveClientToPKVendorClientDataList(ClientToPKVendorClientDataList list);
        public abstract TrainingAreaList GetTrainingDataCombined();
        public abstract TrainingAreaList GetTrainingAreas();
        /// <summary>
        /// Each training level takes a standard ID and a custom ID together, as does
        /// GetTrainingLinks.
        /// </summary>
        public abstract TrainingGroupList GetTrainingGroups(int AreaID, int CustomAreaID);
        public abstract TrainingLinkList GetTrainingLinks(int GroupID, int CustomGroupID);
    }
}

// RemoteDataAccessSQL.UpdateCustomTrainingArea.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Data;
    using System.Data.SqlClient;
    using System.Collections.Generic;
    using System.Xml;
    using TormeVex;
    using System.Net.Mail;
    using ZALDETIA.IDataAccess;
    using ResourceSchedulingClassLibrary;
    using MindFusion.Scheduling;
    using ResourceSchedulingDataAccess;
    using System.Collections;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        public abstract int UpdateCustomTrainingArea(TrainingArea Area);
        public abstract int UpdateCustomTrainingGroup(int AreaID, int CustomAreaID, TrainingGroup Group);
        /// <summary>
        /// UpdateCustomTrainingArea, UpdateCustomTrainingGroup and UpdateCustomTrainingLink return
        /// an int and take the parent's standard and custom IDs.
        /// </summary>
        public abstract int UpdateCustomTrainingLink(int GroupID, int CustomGroupID, TrainingLink Link);
        public abstract bool DeleteAllMessages();
        public abstract bool DeleteMessage(Guid MessageID);
        public abstract int GetUnreadMessageCount();
        /// <summary>
        /// Takes an XmlNode and an IFormatProvider, so the caller chooses the format used for
        /// values in the node.
        /// </summary>
        public abstract bool UpdateQuoteFields(XmlNode quoteNode, Guid QuoteID, IFormatProvider format);
        public abstract bool UpdateMessage(Message m);
        public abstract List<Message> GetMessagesForQuote(Guid QuoteID);
        public abstract Message GetNextMessage();
        public abstract bool UpdateLeadTime(Guid QuoteID, XmlNode LineItemMasters);
        public abstract MessageList GetDisplayMessages();
        public abstract Dictionary<Guid, string> GetQuoteNotesForQuotes(List<System.Guid> quoteIDs);
        public abstract void AddToEmailQueue(Guid lineItemID, string fromAddress, string toAddresses, string body, string subject, string calendarText);
        public abstract bool CheckUserAccessToResourceSchedules(Guid UserID);
        /// <summary>
        /// Takes the dates to check and returns a List&lt;DateTime&gt;.
        /// </summary>
        public abstract List<DateTime> CheckUserAvailability(Guid userID, List<DateTime> dateTimes);
        public abstract void DeleteAppointment(string AppointmentID);
        public abstract void DeleteResourceGroup(ResourceGroup oGroup);
        public abstract void FillHistoricalServiceTable(Guid QuoteID, ref DataTable HistoricalInfo);
        /// <summary>
        /// Returns a DataTable; the parameterless GetAllUsers elsewhere returns clsUserList.
        /// </summary>
        public abstract DataTable GetAllUsers(int resourceGroupID, bool allowExternalUsers, int licenseID);
        public abstract DataTable GetAppointmentCancellationReasons(int licenseID);
        public abstract List<MindFusion.Scheduling.WinForms.DateStyle> GetAvailableSchedulePercentages(DateTime dtStart, DateTime dtEnd, int iResourceGroupID);
        public abstract DataTable GetClientInformation(Guid UserID, bool manufacturer, int userContext);
        public abstract List<ContactObject> GetContactsForResourceGroup(int iResourceGroupID);
        public abstract DataTable GetHistoricalServiceTable(Guid QuoteID);
        public abstract List<LineItemInformation> GetLineItemsForQuote(Guid QuoteID, int UserContext);
        public abstract DataTable GetScheduleInfoForGroupByDate(DateTime dtDate, int iResourceGroupID);
        public abstract List<ContactObject> GetSchedulableUsers(int licenseID);
        public abstract ServiceInformation GetServiceInfoForAppointment(AppointmentObject Appointment, int userContext);
        public abstract ServiceInformation GetServiceInfoForQuote(Guid QuoteID, int userContext);
        public abstract DataTable GetServiceQuoteSearchResults(AppointmentSearchFilter SearchParameters);
        public abstract DataSet GetTouchTimeData(int licenseID);
        public abstract DataTable GetTouchTimeInfoForQuote(QuoteInformation Quote);
        public abstract List<DateTime> GetUnavailableDatesForResourceGroup(int resourceGroupID, bool recentOnly);
        public abstract List<DateTime> GetUnavailableDatesForUser(Guid userID, bool recentOnly);
        public abstract List<AppointmentObject> LoadAppointmentsForContacts(List<Contact> alUsers, DateTime dtStartDate, DateTime dtEndDate, int userContext);
        public abstract List<ResourceGroup> LoadResourceGroups(Guid UserID, int licenseID);
        public abstract string SaveAppointment(AppointmentObject oAppointment, int UserContext);
        public abstract void SaveAppointmentCancellationReasons(DataTable reasons);
        public abstract void SaveResourceGroup(ResourceGroup oGroup, int licenseID);
        public abstract void SaveTouchTimeInfoForQuote(DataTable LineItemTouchTimes);
        public abstract void SaveUsers(DataTable dtUsers);
        public abstract void SaveUnavailableDatesForUser(Guid userID, List<DateTime> modifiedDateTimes);
        public abstract void SaveUnavailableDatesForResourceGroup(int resourceGroupID, List<DateTime> modifiedDateTimes);
        public abstract void SaveUserContactType(Guid userID, ContactType type);
        public abstract void UpdateLineItemDescriptions(List<LineItemInformation> LineItems);
        public abstract void UpdatePlannedShipDates(Guid QuoteID);
        /// <summary>
        /// Adds a Date to the QuoteID-only overload.
        /// </summary>
        public abstract void UpdatePlannedShipDates(Guid QuoteID, DateTime Date);
        public abstract void UpdateQuoteToScheduledStatus(QuoteInformation oQuote);
        /// <summary>
        /// userContext is a UserContexts value here, while most scheduling members in this block
        /// take a plain int userContext.
        /// </summary>
        public abstract DataTable GetLineItemInstallationChargesForQuote(Guid QuoteID, UserContexts userContext);
        public abstract void UpdateConfirmedByForQuotes(string quoteIDs, Guid userID);
        public abstract ReasonCodeList GetServiceReasonCodes();
        public abstract DataTable GetLineItemAdditionalCharges(Guid gQuoteID);
        public abstract void SaveLineItemAdditionalCharges(DataTable dtCharges);
        public abstract void SaveLineItemInstallLineModification(LineItemInstallLineModification oLineItemInstallLineModification);
        public abstract List<AppointmentObject> GetAppointmentsForQuote(Guid gQuoteID);
        public abstract List<LineItemInstallLineModification> GetLineItemInstallLineModification(Guid gLineItemID);
        public abstract DataTable GetSchedulableHeldItemsForQuote(Guid gQuoteID);
        public abstract void UpdateSchedulableHeldItemsForQuote(DataTable oData);
        public abstract void CompleteAppointment(AppointmentObject oAppointment, int UserContext);
        /// <summary>
        /// CompleteAppointment and CancelAppointment take the same appointment object and int
        /// context.
        /// </summary>
        public abstract void CancelAppointment(AppointmentObject oAppointment, int UserContext);
    }
}

// RemoteDataAccessSQL.UpdateConfirmedByForAppointments.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Text;
    using System.Data;
    using System.Data.SqlClient;
    using System.Xml;
    using System.Transactions;
    using System.Linq;
    using System.Collections.Generic;
    using System.Globalization;
    using Newtonsoft.Json;
    using CommonQuotation = TormeVex.Quotation;
    using WeltaRia.Log;
    using ResourceSchedulingClassLibrary;
    using ParadigmPlusWebCommon = WeltaRia.WebCommon;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        /// <summary>
        /// appointmentIDs is one string, as quoteIDs is in UpdateConfirmedByForQuotes.
        /// </summary>
        public abstract void UpdateConfirmedByForAppointments(string appointmentIDs, System.Guid userID);
        public abstract DataTable GetQuoteTaskSearchResults(AppointmentSearchFilter SearchParameters);
        public abstract DataTable GetClientsForScheduledQuoteTasks();
        public abstract ServiceInformation GetScheduledTaskQuoteDetails(int quoteWFTaskID, int userContext);
        public abstract void GetScheduledQuoteTaskHistory(int quoteTaskID, ref DataTable historicalInfo);
        /// <summary>
        /// Takes a SqlConnection from the caller.
        /// </summary>
        public abstract DataTable GetResourceSchedulingSearchResultInfoForQuote(Guid quoteID, SqlConnection connection);
        public abstract TormeVex.PKConformanceRules.PKConformanceRuleList GetPKConformanceRules(bool activeOnly, TormeVex.PKConformanceRules.AvailableRuleContexts context);
        public abstract TormeVex.ActiveReportList GetAllPKTestActiveReports();
        public abstract TormeVex.ActiveReportList GetAllUnitTestActiveReports();
        public abstract TormeVex.Brands.TransformationPKInfoList GetTransformationPKInfo();
        public abstract string GetAttributeSignOffDisclaimer();
        public abstract void SaveAttributeSignOffDisclaimer(string signOffDisclaimer);
        public abstract void DeleteAttributeSignOffDisclaimer();
        public abstract TormeVex.StatusTypes GetClientStatus(Guid ClientID);
        /// <summary>
        /// Takes a UserID with a PassWord string.
        /// </summary>
        public abstract TormeVex.GroupList GetGroups(Guid UserID, string PassWord);
        /// <summary>
        /// Seven out arrays: configurators, three XML arrays and three last-updated arrays, all
        /// assigned by the override.
        /// </summary>
        public abstract void GetPreferencesGlobalChanges(out System.Guid[] Configurators, out string[] PreferencesXML, out string[] GlobalChangesXML, out string[] GlobalSeriesChangesXML, out DateTime[] PreferencesLastUpdated, out DateTime[] GlobalChangesLastUpdated, out DateTime[] GlobalSeriesChangesLastUpdated);
        /// <summary>
        /// Adds two out int arrays, PreferencesLCIDS and GlobalChangesLCIDS, to the seven outs of
        /// GetPreferencesGlobalChanges.
        /// </summary>
        public abstract void GetPreferencesGlobalChangesTranslation(out System.Guid[] Configurators, out string[] PreferencesXML, out string[] GlobalChangesXML, out string[] GlobalSeriesChangesXML, out DateTime[] PreferencesLastUpdated, out DateTime[] GlobalChangesLastUpdated, out DateTime[] GlobalSeriesChangesLastUpdated, out int[] PreferencesLCIDS, out int[] GlobalChangesLCIDS);
        public abstract string GetClientsToReports(Guid ClientID);
        public abstract string GetClientsToReportsAssociationSetting();
    }
}

// RemoteDataAccessSQL.LoadLineItemAppliedCustomerPromotions.cs
namespace ZALDETIA.IDataAccess
{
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
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        public abstract SalesTerritoryList GetSalesTerritoriesForUser(Guid userID, bool isManufacturer);
        public abstract WeltaRia.WebCommon.LimitedActionsList GetAllLimitedActionInformation(string sAssociatedSecurity);
        public abstract void SaveAllLimitedActionInformation(WeltaRia.WebCommon.LimitedActionsList lal);
        public abstract GlobalSettings GetGlobalSettings();
        /// <summary>
        /// Two outs, an int fulfillmentType and a bool, assigned by the override.
        /// </summary>
        public abstract void GetClientInstallWarrantyInfo(Guid clientID, out int fulfillmentType, out bool isEligibleForWarranty);
    }
}

// RemoteDataAccessSQL.LineItemMasterReorderLinesLoad.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.SqlClient;
    using System.Linq;
    using TormeVex;
    using TormeVex.Quotation;
    using System.Runtime.Caching;
    using System.Windows.Forms;
    using System.Text;
    using ZALDETIA.UpdatePKBusinessLogic;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        public abstract LineItemMasterReorderLineList GetAllOtherReorderLinesForLineItemMaster( List<Guid> lineItemMasterIDs);
        public abstract int ImportClientGroupingVersion(Guid ClientGroupID, TormeVex.ClientGroupingVersion ClientGroupingVersion);
        public abstract bool ClientGroupingVersionExists(ClientGroupingForAdmin ClientGroup);
        public abstract void LoadDiscountsTranslations();
        public abstract Clients GetClientBasicInfo(Guid clientID);
        public abstract BaseLineDataList GetBaseLineSessionInfo();
        /// <summary>
        /// sGroupIDs is a params array, so GetTestCaseCount() compiles and passes an empty array
        /// rather than null.
        /// </summary>
        public abstract Dictionary<string, int> GetTestCaseCount(params string[] sGroupIDs);
        /// <summary>
        /// Takes an int session ID and a string array of IDs.
        /// </summary>
        public abstract void SetBaseLineSessionInfo(int iSessionID, string[] sIDs);
        public abstract bool TestSessionClientResultsHasData();
        public abstract QuotePrintHeader GetDefaultQuotePrintHeaderForUser(Guid userID);
        /// <summary>
        /// IncludeAssignedHeader decides whether the assigned header is part of the list.
        /// </summary>
        public abstract QuotePrintHeaderList GetQuotePrintHeaders(Guid UserID, bool IncludeAssignedHeader);
    }
}

// RemoteDataAccessSQL.SaveQuotePrintHeaders.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Data.SqlClient;
    using TormeVex;
    using ZALDETIA.IDataAccess;
    using System.Data;
    using System.Text;
    using System.Collections.Generic;
    using System.Transactions;
    using ZALDETIA.UpdatePKBusinessLogic;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        public abstract void SaveQuotePrintHeaders(QuotePrintHeaderList QuotePrintHeaders);
        public abstract bool IsQuotePrintHeaderExist(string HeaderName);
        /// <summary>
        /// Three out ints beside the bool result, all assigned by the override.
        /// </summary>
        public abstract bool UserHasNewRecordsToView(Guid UserID, out int LastChngRecordViewed, out int TotalNumberOfChanges, out int LatestChange);
        public abstract ClientGroupingChangeLogList GetClientGroupingHistoryData(int iFromRow, int iToRow);
        public abstract void UpdateGroupChangedLogViewed(int GrpChangeNumber, System.Guid gUserID);
        public abstract bool SaveClientGroupingChangeLog(ClientGroupingChangeLog oChangeLog, ChangeActionBy oChangeActionBy);
        public abstract int GetPublishVersion(int brandID, int pkVersion);
        public abstract Dictionary<int, string> GetProductTreeImageLocation(List<int> brandIDs);
        public abstract Dictionary<int, int> GetBrandByHighestPKVersion(List<int> brandIDs, int numberOfBrands);
        /// <summary>
        /// generationTime defaults to null, so SaveLineItemMasterUpdatePKResult(id, result) passes
        /// null.
        /// </summary>
        public abstract void SaveLineItemMasterUpdatePKResult(Guid lineItemMasterID, UpdatePKResult updateResult, DateTime? generationTime = null);
        public abstract UpdatePKResultDictionary GetUpdatePKResultsForQuote(Guid QuoteID);
        public abstract void MarkLineItemMasterUpdatePKResultAsViewed(Guid LineItemMasterID, bool Viewed);
        public abstract string GetExternalQuoteData(Guid QuoteID);
        public abstract Dictionary<int, string> GetAllMPShippingCompletionReports();
        public abstract bool UpdateClientsToMPShippingCompletionReport(Guid clientID, int shippingCompletionReportID, bool sendByFax);
        /// <summary>
        /// sendByFax is out, beside the int report ID.
        /// </summary>
        public abstract int GetShippingCompletionReportForClient(Guid clientID, out bool sendByFax);
        public abstract Dictionary<int, string> LoadAllManufacturingBranches();
        public abstract Dictionary<Guid, string> LoadAllShippingCalendars();
        public abstract ShippingCalendar LoadShippingCalendarRowsByShippingCalendarID(Guid CalendarID);
        public abstract bool SaveShippingCalendar(string ShippingCalendarData);
    }
}

// RemoteDataAccessSQL.LoadShippingCalendarAssociationByClientShipAddress.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.SqlClient;
    using System.Globalization;
    using System.Linq;
    using System.Net.Http;
    using System.Transactions;
    using System.Web;
    using System.Web.UI;
    using TormeVex;
    using TormeVex.Brands;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        public abstract List<CommonLibrary.ClientShippingCalendarAssociation> LoadShippingCalendarAssociationByClientShipAddress(Guid ClientShipAddressID);
        public abstract bool SaveShippingCalendarAssociation(string ShippingCalendarAssociationData);
        public abstract List<CommonLibrary.ShippingCalendarRow> GetDatesForLineItemsFromShippingCalendar(Guid ClientShipID, Guid ShippingBranchID1, Guid ManufacturingBranchID);
        public abstract List<int> GetPublishVersionsForBrand(int brandID);
        /// <summary>
        /// Three outs, two dates and an int, beside the bool result.
        /// </summary>
        public abstract bool GetPublishInfoForBrandAndVersion(int brandID, int versionNumber, out DateTime downloadedDate, out DateTime publishDate, out int brandPkVersion);
        public abstract List<CommonLibrary.Clients> GetClientsForPKVersionAndBrand(int pkVersion, int brandID);
        public abstract List<Guid> GetClientsForClientGrouping(Guid clientGroupingID);
        public abstract List<Clients> GetClientsForBrand(int brandID);
        public abstract CPBrandList GetBrandsAndVersionsForClient(Guid clientID);
        public abstract Dictionary<Guid, MachineDownloadInformation> GetMachinePKDownloadInformationFromClient(Guid clientID);
        /// <summary>
        /// Takes key and translation column lists with a CultureInfo; the save and read methods in
        /// the next block take the same shape.
        /// </summary>
        public abstract DataSet LoadTranslationData(string Table, List<string> KeyColumns, List<string> TranslationColumns, CultureInfo CultureInfo);
    }
}

// RemoteDataAccessSQL.SaveTranslationData.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.SqlClient;
    using System.Text;
    using System.Runtime.Caching;
    using TormeVex;
    using System.Globalization;
    using TormeVex.Quotation;
    using TormeVex.Preferences;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        public abstract bool SaveTranslationData(string Table, DataTable data, List<string> KeyColumns, List<string> TranslationColumns, CultureInfo CultureInfo);
        public abstract bool IsTableNeedExport(string Table);
        public abstract DataTable GetDataTableFromSQL(string Table, List<string> KeyColumns, List<string> TranslationColumns, CultureInfo culture);
        /// <summary>
        /// Saves one DataRow with the same table, key columns, translation columns and culture.
        /// </summary>
        public abstract void SaveRowToDatabase(string Table, List<string> KeyColumns, List<string> TranslationColumns, DataRow row, CultureInfo culture);
        public abstract void DeleteEmptyRows(string Table, List<string> TranslationColumns);
        public abstract PricingProfiles GetUserPricingProfiles(Guid userID, bool activeOnly);
        public abstract PricingProfile GetPricingProfile(int ProfileID);
        public abstract int AddPricingProfile(PricingProfile pricingProfile);
        public abstract bool UpdatePricingProfile(PricingProfile pricingProfile);
        /// <summary>
        /// Profiles are added with an int result, updated and deleted with bool, and deleted by int
        /// ProfileID.
        /// </summary>
        public abstract bool DeletePricingProfile(int ProfileID);
        public abstract List<ImageOverlayTreeNode> LoadProductTreeOverlayImageRules(int brandID);
        public abstract void CleanupUnusedImagePaths();
        public abstract void SaveProductTreeImageOverlayRules(List<ImageOverlayTreeNode> list, int brandID);
        public abstract ProductTreeOverlayImageRuleEntityList GetProductTreeOverlayImageRules();
        public abstract ProductTreeOverlayImageToFilePathEntityList GetProductTreeOverlayImageFilePaths();
    }
}

// RemoteDataAccessSQL.IsLIMOnATwoStepQuote.cs
namespace ZALDETIA.IDataAccess
{
    using TormeVex;
    using TormeVex.SeparationMode;
    using Newtonsoft.Json;
    using System;
    using System.Data;
    using System.Data.SqlClient;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        public abstract void DeleteCreditMemo(Guid ID);
        public abstract CreditMemo GetCreditMemo(Guid ID);
        public abstract void DeleteClientNotes(Guid ClientID);
        public abstract void DeleteClientNote(Guid ID);
        public abstract void SaveClientNotes(CommonLibrary.ClientNoteList alClientNotes, Guid ClientID);
        public abstract CommonLibrary.ClientNote GetClientNote(Guid ID);
        public abstract Int32 ClientNoteCount(Guid ClientID);
        /// <summary>
        /// Adds a ClientNoteTypes filter to the count by ClientID. GetClientNotes follows the same
        /// one-and-two-argument pattern.
        /// </summary>
        public abstract Int32 ClientNoteCount(Guid ClientID, CommonLibrary.ClientNoteTypes NoteType);
        /// <summary>
        /// IncludeEnum is the only parameter.
        /// </summary>
        public abstract CommonLibrary.ClientNoteTypeList GetClientNoteTypes(Boolean IncludeEnum);
        public abstract CommonLibrary.ClientNoteList GetClientNotes(Guid ClientID);
        public abstract CommonLibrary.ClientNoteList GetClientNotes(Guid ClientID, CommonLibrary.ClientNoteTypes NoteType);
        public abstract void SaveClientNote(CommonLibrary.ClientNote clientNote, Guid ClientID);
        public abstract bool GetClientContractAdjustments(Guid ClientID);
        public abstract bool GetClientPORequired(Guid ClientID);
        public abstract void SaveCreditMemo(CreditMemo cm);
        public abstract System.Data.DataSet GetCreditMemosForDisplay();
        /// <summary>
        /// Adds a ClientID to the parameterless overload.
        /// </summary>
        public abstract System.Data.DataSet GetCreditMemosForDisplay(Guid ClientID);
        /// <summary>
        /// The list overload of BuildQuoteTree, returning QuoteLimitedInfoList.
        /// </summary>
        public abstract ZALDETIA.IDataAccess.QuoteLimitedInfoList BuildQuoteTree(System.Collections.Generic.List<Guid> QuoteIDs, bool loadChildren);
        /// <summary>
        /// numberOfQuotesLimit, a list of QuoteIDs and loadRelatedQuotes go with the metadata list.
        /// </summary>
        public abstract CommonLibrary.Quotation.ProjectGridDisplayQuoteInfoList LoadQuoteDisplayInfo(CommonLibrary.Quotation.DisplayFieldMetaDataList metaData, int numberOfQuotesLimit, System.Collections.Generic.List<Guid> QuoteIDs, bool loadRelatedQuotes);
    }
}

// RemoteDataAccessSQL.GetProductTreeImageOverlay.cs
namespace ZALDETIA.IDataAccess
{
    using TormeVex;
    using TormeVex.ABTesting;
    using TormeVex.Brands;
    using TormeVex.NameValue;
    using TormeVex.Quotation;
    using TormeVex.StockUnits;
    using ZALDETIA.IDataAccess;
    using ZALDETIA.User;
    using WeltaRia.WebCommon;
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.SqlClient;
    using System.Text;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        /// <summary>
        /// queryFilter is a raw string.
        /// </summary>
        public abstract IEnumerable<ProdNodeImageOverlay> GetProductTreeImageOverlay(string queryFilter);
        public abstract string GetGlobalSetting(string settingName);
        public abstract bool IsCalnovioEnvironment();
        public abstract ABTestDefinitionCollection GetAllABTests();
        public abstract DateTime GetSynchronizationTableLastModified(LocalSynchronizationTableType tableType);
        public abstract QuoteHashCodeTypeVersion GetQuoteHashCodeTypeVersion(Guid quoteID);
        /// <summary>
        /// Four filter option strings go with the quote; FindProductBuilderSKURecords below takes
        /// the same four, plus a SKUIdentifier and a Description.
        /// </summary>
        public abstract bool SaveSKUFilteringInformation(clsQuotation quote, string FilterOption1, string FilterOption2, string FilterOption3, string FilterOption4);
        public abstract ProductBuilderRecordList FindProductBuilderSKURecords(Guid ClientID, Guid CompanyID, string SKUIdentifier, string FilterOption1, string FilterOption2, string FilterOption3, string FilterOption4, string Description);
    }
}

// RemoteDataAccessSQL.GetDefaultTwoStepCompanyID.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Data;
    using System.Data.SqlClient;
    using System.Windows.Forms;
    using TormeVex;
    using TormeVex.Quotation;
    using ZALDETIA.DealerIntegration.Framework;
    using WeltaRia.WebCommon.Encryption;
    using System.Collections.Generic;
    using System.Data.Common;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        public abstract Guid GetDefaultTwoStepCompanyID(Guid userId, bool forceDefault, Guid clientId);
        public abstract UserToTwoStepCompanyList GetUsersToTwoStepCompanies(Guid userId, ClientsList clientList);
        /// <summary>
        /// clientId defaults to null, so GetTwoStepCompaniesForUser(userId) passes null.
        /// </summary>
        public abstract UserToTwoStepCompanyList GetTwoStepCompaniesForUser(Guid userId, Guid? clientId = null);
        public abstract Boolean SaveUserTwoStepCompany(Guid userId, Guid twoStepCompanyId, Boolean setDefault);
        public abstract Boolean UserEmailAddressIsUnique(Guid userId, string userEmail);
        public abstract Boolean UserIntegrationIdIsUnique(Guid userId, string userIntegrationId);
        public abstract Boolean RemoveTwoStepCompanyForUser(Guid userId, Guid twoStepCompanyId);
        public abstract Boolean RemoveTwoStepCompanyAssociationsForCompany(Guid twoStepCompanyId);
        public abstract void UpdateHasLinesThatHaveNotBeenOrdered(Guid QuoteID);
        public abstract void ClearOrderHoldForOrder(Guid QuoteID, Guid UserID, Boolean UseOrderHoldQueue);
        public abstract void ClearUpdatePKFlag(Guid QuoteID);
        public abstract void TransitionUserQuoteLockToServerProcessingLock(Guid QuoteID);
        public abstract bool GetClientLockExclusive(System.Guid clientID, System.Guid userID, out string lockedByUserName, out DateTime lockedTime);
        /// <summary>
        /// GetClientLockExclusive and GetClientLock share the same signature, two outs and a bool
        /// result, so only the name chooses which runs.
        /// </summary>
        public abstract bool GetClientLock(System.Guid clientID, System.Guid userID, out string lockedByUserName, out DateTime lockedTime);
        public abstract bool ReleaseClientLock(Guid ClientID, Guid UserID);
        public abstract bool CheckClientLock(Guid ClientID, Guid UserID);
        public abstract bool LoadIntegrationQuoteInfo(ref ZALDETIA.DealerIntegration.Framework.StandardQuote quote, object additionalSettings);
        /// <summary>
        /// Adds includePendingQuotes to the overload above; quote is ref in both.
        /// </summary>
        public abstract bool LoadIntegrationQuoteInfo(ref ZALDETIA.DealerIntegration.Framework.StandardQuote quote, object additionalSettings, bool includePendingQuotes);
        /// <summary>
        /// userID is ref, so the caller passes an initialised Guid that the override may overwrite.
        /// </summary>
        public abstract bool VerifyUserCredentials(string userName, string password, ref Guid userID);
        public abstract bool UpdateQuoteDealerIntegrationFlag(Guid quoteID, int dealerIntegrationFlag);
        public abstract void UpdateQuoteErrorStatusAndMessage(Guid quoteID, QuoteErrors errorStatus, string errorStatusMessage);
        public abstract List<Guid> GetQuotesForUserByDealerFlag(Guid userID, int quoteStatus, int dealerIntegrationFlag, DateTime minimumOrderDate);
        /// <summary>
        /// Adds an int pendingIntegrationTimeLimit to the four-argument overload above.
        /// </summary>
        public abstract List<Guid> GetQuotesForUserByDealerFlag(Guid userID, int quoteStatus, int dealerIntegrationFlag, DateTime minimumOrderDate, int pendingIntegrationTimeLimit);
    }
}

// RemoteDataAccessSQL.PostUpdateQuoteFieldsMessage.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using ZALDETIA.DealerIntegration.Framework;
    using System.Data.SqlClient;
    using System.Data;
    using System.Text;
    using System.Xml;
    using TormeVex.Quotation;
    using TormeVex;
    using TormeVex.NameValue;
    using System.Collections.Generic;
    using ZALDETIA.IDataAccess;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        /// <summary>
        /// Takes a user to skip, a clsNameValueList of fields, two display switches and a
        /// lastServerUpdate.
        /// </summary>
        public abstract bool PostUpdateQuoteFieldsMessage(Guid quoteID, Guid userIDtoSkip, string quoteNumber, clsNameValueList updateFields, bool backgroundProcessing, bool displayMessageToUser, DateTime lastServerUpdate);
    }
}

// RemoteDataAccessSQL.Project.cs
namespace ZALDETIA.IDataAccess
{
    using TormeVex.Constants;
    using ZALDETIA.IDataAccess;
    using System;
    using System.Data;
    using System.Data.SqlClient;
    using System.Globalization;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        public abstract CommonLibrary.Quotation.ProjectData LoadProject(Int32 projectID);
        /// <summary>
        /// Two outs, a DateTime and an Int32 hash code, beside the Boolean result.
        /// </summary>
        public abstract Boolean GetProjectLastServerUpdateAndHashcode(Int32 projectID, out DateTime lastUpdated, out Int32 hashCode);
        public abstract Int32 GetProjectID(string projectName, string opportunityID, Boolean UseOpportunityIDForProjects);
        public abstract string GetProjectName(Int32 projectID);
        public abstract Boolean UnlockProject(Int32 projectID);
        /// <summary>
        /// prevLock is out beside the returned LockReason, and stealLock is an input.
        /// </summary>
        public abstract LockReason GetProjectLock(Int32 projectID, Guid userID, Boolean stealLock, out LockReason prevLock);
        public abstract LockReason GetQuoteLock(Guid quoteID, Guid userID);
        public abstract LockReason QuoteLocked(Guid quoteID);
        /// <summary>
        /// newLock is out beside the Boolean result.
        /// </summary>
        public abstract Boolean LockQuoteOrContinueLock(Guid quoteID, Guid userID, out Boolean newLock);
        public abstract Boolean LockQuoteExclusive(Guid quoteID, Guid userID);
        public abstract string GetLockUserName(Guid QuoteID);
        public abstract DateTime GetLockTime(Guid QuoteID);
        public abstract void UnlockQuote(Guid quoteID, Guid userID);
        /// <summary>
        /// evenRemoveServerLocks is the only switch beyond the quote ID; UnlockQuote instead takes
        /// a userID.
        /// </summary>
        public abstract void ForceUnlockQuote(Guid quoteID, bool evenRemoveServerLocks);
        public abstract string GetDisclaimer();
        public abstract string GetQuoteDisclaimer(Guid QuoteID);
        public abstract void SaveDisclaimer(string Disclaimer);
        /// <summary>
        /// Adds a QuoteID to the single-string overload.
        /// </summary>
        public abstract void SaveDisclaimer(string Disclaimer, Guid QuoteID);
        public abstract string GetUserTerritory(string UserName, string ColumnNameInUsersTable);
        /// <summary>
        /// Takes two column name strings along with the quote and the user name.
        /// </summary>
        public abstract bool DoesUserTerritoryMatchQuoteTerritory(Guid QuoteID, string UserName, string ColumnNameInClientsTable, string ColumnNameInUsersTable);
    }
}

// RemoteDataAccessSQL.Quote.cs
namespace ZALDETIA.IDataAccess
{
    using TormeVex.NameValue;
    using TormeVex;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.SqlClient;
    using System.Text;
    using System;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        public abstract QuoteWFInfoList GetQuoteWFInfosForUser(Guid userID, bool manufacturer, int iStartIndex, int iPageLength, QuoteWFInfoSortOptions eOption);
        /// <summary>
        /// Paging uses iStartIndex and iPageLength, as in GetQuoteWFInfosForUser.
        /// </summary>
        public abstract QuoteTaskList GetQuoteTasksForUser(Guid userID, bool manufacturer, List<int> groupIDs, bool bShowInactive, bool bShowFinished, int iStartIndex, int iPageLength, QuoteTaskSortOptions eOption);
        public abstract QuoteTaskList GetCustomProcessQuoteTasksForUser(Guid userID, bool manufacturer, List<int> groupIDs, List<int> brandIDs, List<int> salesTerritories);
        public abstract WorkflowTaskList GetCustomProcessTasksForUser(Guid userID, bool manufacturer, List<int> groupIDs);
    }
}

// RemoteDataAccessSQL1.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.SqlClient;
    using System.Linq;
    using System.Text;
    using ZALDETIA.IDataAccess;
    using TormeVex;
    using ParadigmPlus = WeltaRia;
    using TormeVex.NameValue;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        /// <summary>
        /// Three bools then an int, so the flags IsExternalUser, IsClientSync and IsOnlyClientSync
        /// can be swapped without a compile error.
        /// </summary>
        public abstract WeltaRia.WebCommon.LoginSynchronizationCategories GetLoginSynchronizationCategories(bool IsExternalUser, bool IsClientSync, bool IsOnlyClientSync, int PKVendorID);
        public abstract GroupList GetAllGroups();
        public abstract List<AccessoryManagementInformation> GetAccessoryManagement();
        public abstract DiscountCodeList GetDiscountCodes();
        public abstract DiscountCodeList GetDiscountCodes(int brandID, DiscountCode.AutoGeneratedTypes autoGeneratedType);
        public abstract DiscountCodeList GetDiscountCodesForBrand(int brandID);
        public abstract CustomerPriceItemList GetQuoteCustomerPriceItems(Guid clientID, Guid quoteID);
        public abstract CustomerPriceItemList GetAllCustomerPriceItems();
        public abstract CustomerPriceItem GetCustomerPriceItem(int itemID);
        public abstract bool SaveCustomerPriceItem(CustomerPriceItem item);
        public abstract void DeleteCustomerPriceItem(int itemToDelete);
    }
}

// RemoteDataAccessSQLCatalogVersionsControl.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Data;
    using System.Data.SqlClient;
    using System.Collections.Generic;
    using TormeVex;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        public abstract Dictionary<Guid, List<VersionFilterRule>> GetBrandVersionFilteringRulesByClientIntegrationID(string IntegrationID, VersionType RuleType);
        public abstract List<Guid> GetClientByClientIntegrationID(string IntegrationID);
        public abstract List<VersionRuleHistory> LoadBrandVersionRuleHistory(int BrandID, bool IncludeInactiveRules, VersionType RuleType);
        public abstract string LoadBrandVersionRuleDetails(int HistoryID);
        /// <summary>
        /// ID is Nullable&lt;Guid&gt;, so null is a legal first argument.
        /// </summary>
        public abstract List<TormeVex.CentralizedProductFiltering.CentralizedProductFilterRuleForStoreView> LoadCentralizedProductFilterRulesForClient(Nullable<Guid> ID, TormeVex.CentralizedProductFiltering.CentralizedProductFilterRulesSearchType SearchType);
        public abstract List<TormeVex.CentralizedProductFiltering.CentralizedProductFilterRuleForAdmin> LoadCentralizedProductFilterRulesForBrand(int BrandID);
        public abstract TormeVex.CentralizedProductFiltering.CentralizedProductFilterRuleSet LoadCentralizedProductFilterRuleSetForBrand(int BrandID);
        public abstract TormeVex.CentralizedProductFiltering.CentralizedProductFilterRule LoadCentralizedProductFilterRule(int RuleID, bool AllClients);
        public abstract Dictionary<int, int> GetCentralizedProductFilterRuleVersions(Guid UserID);
    }
}

// RemoteDataAccessSQLInstallChargeMethods.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Data;
    using System.Data.SqlClient;
    using TormeVex;
    using Quote = TormeVex.Quotation;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        public abstract void DeleteInstallationCharges(InstallationChargeList deletedCharges);
        /// <summary>
        /// Takes the HashCode and LineItemMasterID together with an UpdateLIMHashCode switch.
        /// </summary>
        public abstract void SaveLineLevelInstallationCharges(Guid LineItemID, Quote.ChargeList InstallationCharges, bool UpdateLIMHashCode, Guid LineItemMasterID, string HashCode, Guid QuoteID);
    }
}

// RemoteDataAccessSQLTouchTimes.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Data;
    using System.Collections.Generic;
    using ZALDETIA.ApplicationConfiguration;
    using TormeVex;
    using System.Data.SqlClient;
    using TormeVex.Quotation;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        public abstract TouchTimeList GetAllTouchTimes(int licenseID);
        public abstract int UpdateTouchTime(int ID, int Time, int licenseID);
        public abstract void DeleteTouchTime(TouchTimesContext eContext, int ID);
        public abstract TouchTimeData GetTouchTimeData(int ID, TouchTimesContext eContext);
        public abstract List<int> GetTouchTimeServiceRelationships(int problemID, int componentID);
        public abstract List<int> GetTouchTimeProblemRelationships(int serviceID, int componentID);
        public abstract List<int> GetTouchTimeComponentRelationships(int serviceID, int problemID);
        public abstract TouchTimeDataList GetAllTouchTimeData(TouchTimesContext eContext, int licenseID);
        public abstract int UpdateTouchTimeData(TouchTimesContext eContext, int ID, string Code, string Name, string Description, int licenseID);
        public abstract bool TouchTimeInUse(TouchTimesContext eContext, int ID);
        public abstract bool TouchTimeDataInUse(int ComponentID, int ServiceID, int ProblemID);
        public abstract TouchTimeRelationshipList GetTouchTimeRelationships(int ComponentID, int ServiceID, int ProblemID, int TouchTimeID);
        public abstract void UpdateTouchTimeRelationship(int ComponentID, int ServiceID, int ProblemID, int TouchTimeID);
        public abstract void DeleteTouchTimeRelationships(int ComponentID, int ServiceID, int ProblemID, int TouchTimeID);
        /// <summary>
        /// CrewSize and RateType are int?, so either can be null. DeleteTouchTimePricing below
        /// takes the same pair.
        /// </summary>
        public abstract TouchTimePricingList GetTouchTimePricing(int? CrewSize, int? RateType, int licenseID);
        public abstract void UpdateTouchTimePricing(TouchTimePricing TTPricing, int licenseID);
        public abstract void DeleteTouchTimePricing(int? CrewSize, int? RateType, int licenseID);
        public abstract Warranty GetWarranty(int WarrantyID);
        public abstract WarrantyList GetAllWarranties();
        public abstract WarrantyLength GetWarrantyLength(int WarrantyLengthID);
        /// <summary>
        /// Adds a WarrantyDate to the single-ID overload above.
        /// </summary>
        public abstract WarrantyLength GetWarrantyLength(int WarrantyID, DateTime WarrantyDate);
    }
}

// RemoteDataAccessSQL_Old_Implementations.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.SqlClient;
    using System.Linq;
    using System.Text;
    using TormeVex;
    using TormeVex.Quotation;
    using ZALDETIA.IDataAccess;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        public abstract bool SaveQuoteHeaderExpandableFied(QuoteHeaderExpandableField QHEF);
        public abstract bool AddQuoteHeaderExpandableFields(QuoteHeaderExpandableFieldList oList);
        public abstract void SaveClientToPriceBooks(Guid ClientID, Dictionary<int, int> PriceBooks);
        /// <summary>
        /// Three out price book lists, all assigned by the override.
        /// </summary>
        public abstract void GetClientPriceBooks(Guid ClientID, out clsPriceBookList ClientAssociatedPriceBooks, out clsPriceBookList RestrictedByClientPriceBooks, out clsPriceBookList AllClientPriceBooks);
        /// <summary>
        /// ShowAll, ClientID and effectiveDate together select the list.
        /// </summary>
        public abstract clsPriceBookList GetPriceBooks(bool ShowAll, Guid ClientID, DateTime effectiveDate);
        public abstract clsPriceBook GetPriceBookObject(int ID);
        public abstract bool SavePriceBook(clsPriceBook priceBook);
        public abstract clsTemplate GetTemplateByID(int ID);
        public abstract bool SaveTemplate(clsTemplate template);
        public abstract clsTemplateList GetAllTemplatesForClientID(Guid ClientID);
        public abstract string GetTemplateNameByID(int ID);
        public abstract clsTemplate GetTemplateByQuoteID(Guid quoteID);
        public abstract bool AddTemplates(clsTemplateList oList);
        public abstract bool FaxSentForQuote(Guid QuoteID);
        public abstract bool SetFaxSentFlagForQuote(Guid QuoteID, int Value);
        public abstract void SetReportInfoComp(Guid QuoteID, string ReportInfoXML);
        public abstract bool SendReportEmail(clsQuotation currentQuote, string subject, string emailAddress, string fromEmail, string emailMessage, string reportName, string reportOptionsXML, Guid submittedByUserID);
        /// <summary>
        /// Takes the report name, the options XML and a dataSourceXML string, with an
        /// EmailPriority.
        /// </summary>
        public abstract bool SendNonQuoteReportEmail(string messageTo, string messageFrom, string subject, string message, EmailPriority priority, string reportName, string reportOptionsXML, EmailQueueNonQuoteReportTypes reportType, String dataSourceXML);
        public abstract List<int> GetUsersToBrands(Guid UserID);
        public abstract List<int> GetClientsToBrands(Guid clientID);
    }
}

// RemoteDataAccessSQL.GetClientContacts.cs
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Data.SqlClient;
    using System.Data;
    using System.Web.Security;
    using TormeVex.Security;
    using TormeVex.Preferences;
    using ZALDETIA.IDataAccess;
    using WeltaRia.WebCommon;
    using System.Collections.Concurrent;
    using ZALDETIA.RemoteDataAccessSQL;

    public abstract partial class ARemoteDataAccessSQL
    {
        /// <summary>
        /// Takes a ClientData object and returns void.
        /// </summary>
        public abstract void SaveClient(ClientData updateClients);
    }
}

// HistoryXMLCreation.cs: the history reads its names on the
// save's connection and transaction; the lookups built here open their own connection.
namespace ZALDETIA.IDataAccess
{
    using System;
    using System.Collections.Generic;
    using System.Data.SqlClient;

    public abstract partial class ARemoteDataAccessSQL
    {
        /// <summary>
        /// conn and trans are never read. The name comes from the single-argument override, so the
        /// caller's connection and transaction play no part in the lookup.
        /// </summary>
        public string GetDealerVendorName(int VendorID, SqlConnection conn, SqlTransaction trans) { return GetDealerVendorName(VendorID); }
        public String GetShippingMethodName(Guid shippingMethodID, SqlConnection conn, SqlTransaction trans) { return GetShippingMethodName(shippingMethodID); }
        /// <summary>
        /// Ignores conn and trans like the other lookups here and returns the Guid from the
        /// one-argument GetQuoteID.
        /// </summary>
        public Guid GetQuoteID(Guid LineItemID, SqlConnection conn, SqlTransaction trans) { return GetQuoteID(LineItemID); }
        public string GetQuoteNumber(Guid QuoteID, SqlConnection conn, SqlTransaction trans) { return GetQuoteNumber(QuoteID); }
        public string GetUserName(Guid UserID, SqlConnection conn, SqlTransaction trans) { return GetUserName(UserID); }
        public string GetTwoStepCompanyName(Guid companyID, SqlConnection conn, SqlTransaction trans) { return GetTwoStepCompanyName(companyID); }
        public string GetPromotionName(int PromotionID, SqlConnection conn, SqlTransaction trans) { return GetPromotionName(PromotionID); }
        /// <summary>
        /// conn and trans are ignored, and the answer comes from the abstract GetClientName(Guid).
        /// </summary>
        public string GetClientName(Guid ClientID, SqlConnection conn, SqlTransaction trans) { return GetClientName(ClientID); }
        public string GetShippingZoneName(Guid shippingZoneID, SqlConnection conn, SqlTransaction trans) { return GetShippingZoneName(shippingZoneID); }
        /// <summary>
        /// Returns whatever list the single-argument override returns; conn and trans are not
        /// passed on.
        /// </summary>
        public List<Guid> GetLineItemIDsFromLineItemMasterID(Guid LineItemMasterID, SqlConnection conn, SqlTransaction trans) { return GetLineItemIDsFromLineItemMasterID(LineItemMasterID); }
    }
}
