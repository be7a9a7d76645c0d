/*
 * Test doubles for the scheduler. FakeSchedulingData returns the tables a test puts in its fields
 * and logs every call, in order, in Calls. OnlyUsers answers the users-to-service-quote hook with
 * a fixed list and keeps the parameters it was given. FakeQuotes serves quotes from a dictionary
 * keyed by number, and its other members throw. Ui reads private fields by reflection and builds a
 * scheduler configuration from a temporary configuration file.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using ResourceSchedulingClassLibrary;
using TormeVex;
using TormeVex.Quotation;
using WeltaRia.ProgrammingPoints;
using ZALDETIA.ApplicationConfiguration;

namespace ResourceScheduling.Tests
{
    /// <summary>The scheduling server: hands out the tables it holds and records what is written.</summary>
    internal class FakeSchedulingData : IResourceSchedulingDataAccess
    {
        /// <summary>
        /// The same table instances are returned on each call, so a test can fill them beforehand
        /// and see any rows the code under test changes.
        /// </summary>
        public DataTable Charges = new DataTable();
        public DataTable HeldItems = new DataTable();
        /// <summary>
        /// Each entry starts with a tag such as "Charges" or "Cancel", followed by the call's
        /// arguments.
        /// </summary>
        public readonly List<object[]> Calls = new List<object[]>();

        public DataTable GetLineItemInstallationChargesForQuote(Guid QuoteID, UserContexts userContext)
        {
            Calls.Add(new object[] { "Charges", QuoteID, userContext });
            return Charges;
        }

        public DataTable GetSchedulableHeldItemsForQuote(Guid gQuoteID)
        {
            Calls.Add(new object[] { "HeldItems", gQuoteID });
            return HeldItems;
        }

        public void UpdateSchedulableHeldItemsForQuote(DataTable oData)
        {
            // The table's reference is stored, not a copy, so later changes to it show in the
            // record.
            Calls.Add(new object[] { "UpdateHeldItems", oData });
        }

        public void CancelAppointment(AppointmentObject oAppointment, int UserContext)
        {
            Calls.Add(new object[] { "Cancel", oAppointment, UserContext });
        }
    }

    /// <summary>A customer's hook that lets only the listed users service quotes.</summary>
    internal class OnlyUsers : AProgrammingPoints
    {
        /// <summary>
        /// A null list is passed through unchanged as the result's UserIdList.
        /// </summary>
        public List<string> Allowed;
        public GetUsersToServiceQuoteParameters Asked;

        public override GetUsersToServiceQuoteResultsParameters GetUsersToServiceQuote(GetUsersToServiceQuoteParameters parameters)
        {
            // Kept so a test can assert what the scheduler asked for.
            Asked = parameters;
            return new GetUsersToServiceQuoteResultsParameters { UserIdList = Allowed };
        }
    }

    /// <summary>The quote store, holding quotes by number.</summary>
    internal partial class FakeQuotes : ZALDETIA.IDataAccess.IDataAccess
    {
        /// <summary>
        /// Keys are compared with the default string comparer, which is case-sensitive, so "q-1"
        /// does not find "Q-1".
        /// </summary>
        public readonly Dictionary<string, clsQuotation> Quotes = new Dictionary<string, clsQuotation>();

        public bool LoadQuote(ref clsQuotation oQD, string QuoteNumber)
        {
            clsQuotation quote;
            // For an unknown number the method returns false and leaves the caller's quote
            // untouched.
            if (!Quotes.TryGetValue(QuoteNumber, out quote))
                return false;
            oQD = quote;
            return true;
        }

        public bool LoadQuote(ref clsQuotation oQD) { throw new NotSupportedException(); }
        public bool AddSmartQuote(clsQuotation quote, Guid userID, out Guid quoteHistoryID) { throw new NotSupportedException(); }
        public bool DeleteLineItemMaster(Guid oIMid, Guid QuoteID) { throw new NotSupportedException(); }
        public ExcludedDatesList GetAllExcludedDates() { throw new NotSupportedException(); }
        public bool LockQuoteExclusive(Guid quoteID, Guid userID) { throw new NotSupportedException(); }
        public string GetLockUserName(Guid QuoteID) { throw new NotSupportedException(); }
        public void UnlockQuote(Guid quoteID, Guid userID) { throw new NotSupportedException(); }
        public WorkflowGroupList GetAllWorkflowGroups() { throw new NotSupportedException(); }
        public string GetClientExtraField(Guid ClientID, int Field) { throw new NotSupportedException(); }
        public List<Guid> GetShippingBranchIdsForProductGroup(string productGroupName) { throw new NotSupportedException(); }
        public int GetPublishVersion(int brandID, int pkVersion) { throw new NotSupportedException(); }
        public DateTime GetLockTime(Guid QuoteID) { throw new NotSupportedException(); }
        /// <summary>
        /// Both the getter and the setter throw, so even assigning UserID fails.
        /// </summary>
        public Guid UserID { get { throw new NotSupportedException(); } set { throw new NotSupportedException(); } }
        public Guid GetConfiguratorID(ConfiguratorTypes type) { throw new NotSupportedException(); }
        public ZALDETIA.IDataAccess.QuoteLimitedInfo GetQuoteLimitedInfo(Guid QuoteID, bool LoadChildren) { throw new NotSupportedException(); }
        public System.Data.DataSet GetAllClients(bool IsManufacturer, TormeVex.ClientFilter filter, TormeVex.NameValue.SqlSearchList searchFields) { throw new NotSupportedException(); }
        public System.Collections.ArrayList GetClientsForUser(Guid UserID, bool bManufacturer, bool DisplayIntegrationID) { throw new NotSupportedException(); }
        public POLineItemStatusCodeList GetPOHeaderStatusCodes() { throw new NotSupportedException(); }
        public TormeVex.Brands.CPBrandList GetAllBrands(bool ActiveBrandsOnly) { throw new NotSupportedException(); }
        public string GetBrandName(int ConfiguratorType, int PKVersion, int BrandID) { throw new NotSupportedException(); }
        public TormeVex.ConfiguratorTypes GetConfiguratorType(Guid ConfiguratorID) { throw new NotSupportedException(); }
        public TormeVex.Preferences.PricingProfile GetPricingProfile(int ProfileID) { throw new NotSupportedException(); }
    }

    internal static class Ui
    {
        public static T Get<T>(object owner, string name)
        {
            // The binding flags find only non-public instance fields declared on the owner's
            // runtime type, not private fields of its base classes; a name that is absent makes
            // GetField return null.
            return (T)owner.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(owner);
        }

        /// <summary>The settings as the scheduler builds them from the shared configuration file.</summary>
        public static ResourceSchedulingConfiguration Config(string attributes)
        {
            // A fresh folder for each call keeps tests that run in parallel from sharing one file.
            string folder = Path.Combine(Path.GetTempPath(), "ResourceSchedulingTests-" + Guid.NewGuid());
            Directory.CreateDirectory(folder);
            // The file gets the configuration file name and one Config element with the attributes
            // spliced in raw; Config("A=\"1\"") writes <Config A="1" />.
            File.WriteAllText(Path.Combine(folder, clsApplicationConfiguration.IPConfigFileName), "<Config " + attributes + " />");
            clsApplicationConfiguration appConfig = new clsApplicationConfiguration(folder);
            // The folder is removed before returning, so only what appConfig holds once
            // constructed reaches the result.
            Directory.Delete(folder, true);
            // The remaining constructor arguments are fixed for every test.
            return new ResourceSchedulingConfiguration(appConfig, false, "", 30, Color.Lavender, false, false, false, false, false, false);
        }
    }
}
