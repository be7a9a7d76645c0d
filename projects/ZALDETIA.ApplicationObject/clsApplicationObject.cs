using System;
using ZALDETIA.User;

namespace ZALDETIA.ApplicationObject
{
    /// <summary>
    /// The running application's shared state, handed to each screen and plug-in: here the
    /// logged-in user, whose rights decide what they may see.
    /// </summary>
    public partial class clsApplicationObject
    {
        public clsUser User { get; set; }

        /// <summary>The application's settings, read from its configuration files.</summary>
        public ZALDETIA.ApplicationConfiguration.clsApplicationConfiguration AppConfig { get; set; }

        /// <summary>The data access the client works against: the local store or the server database.</summary>
        public ZALDETIA.IDataAccess.IDataAccess DataAccess { get; set; }

        /// <summary>The local store's data access: its database and quote files.</summary>
        public ZALDETIA.LocalDataAccess.clsDataAccess LocalDataAccess { get; set; }

        /// <summary>The server database's data access.</summary>
        public ZALDETIA.IDataAccess.ARemoteDataAccessSQL RemoteDataAccessSQL { get; set; }

        /// <summary>
        /// Makes RemoteDataAccessSQL: the server database's data access on the configuration's
        /// SQLServerConnectionString, working for the logged-in user and its machine, if any, and the data access
        /// of an object made without the local store (a web service's). The programs pass
        /// true and the scheduler null; the parts do not say what the flag chose (its logging
        /// wrapper is left out), so each value makes the same data access.
        /// </summary>
        public void CreateRemoteDataAccessSQL(bool? option)
        {
            global::ZALDETIA.RemoteDataAccessSQL.RemoteDataAccessSQL access = new global::ZALDETIA.RemoteDataAccessSQL.RemoteDataAccessSQL();
            access.Initialize(null, AppConfig);
            if (User != null)
            {
                access.UserID = User.UserID;
                access.MachineID = User.MachineID;
            }
            RemoteDataAccessSQL = access;
            if (m_bServerOnly)
                DataAccess = access;
        }

        /// <summary>
        /// Makes User the server database's user of that ID: its details and its merged security,
        /// with its configurator security for that client (none when clientID is null), on the data access's machine.
        /// </summary>
        public void FillUserFromSqlServer(Guid userID, Guid? clientID)
        {
            clsUser user = new clsUser { UserID = userID, MachineID = RemoteDataAccessSQL.MachineID };
            ((global::ZALDETIA.RemoteDataAccessSQL.RemoteDataAccessSQL)RemoteDataAccessSQL).FillUserAndSecurity(user, clientID);
            User = user;
            RemoteDataAccessSQL.UserID = userID;
        }

        /// <summary>The client's data access through the quote web service.</summary>
        public ZALDETIA.RemoteDataAccess.RemoteDataAccess RemoteDataAccess { get; set; }

        /// <summary>
        /// What a quote's totals are priced with, for this application's user and configuration: the
        /// quote's tax code, from the server for a positive ID (as WeltaRia.BaseCampDealerIntegration builds it), and its client's list price codes.
        /// </summary>
        public TormeVex.Quotation.QuotePricingParams GetQuotePricingParams(TormeVex.Quotation.clsQuotation Quote)
        {
            TormeVex.ClientTaxCode oTaxCode = Quote.ClientTaxCodeID > 0 && RemoteDataAccessSQL != null ? RemoteDataAccessSQL.GetClientTaxCode(Quote.ClientTaxCodeID) : null;
            return GetQuotePricingParams(Quote, User, AppConfig, oTaxCode, UseCustomerListPriceCodes(Quote.ClientID));
        }

        /// <summary>
        /// Brings the client's extra fields from the server database into the local one, on a
        /// worker thread when Threaded; nothing happens without a server database.
        /// </summary>
        public void SyncClientData(Guid ClientID, bool Threaded)
        {
            if (RemoteDataAccessSQL == null)
            {
                return;
            }
            System.Threading.ThreadStart oSync = () =>
            {
                string[] aFields = new string[25];
                for (int i = 0; i < aFields.Length; i++)
                {
                    aFields[i] = RemoteDataAccessSQL.GetClientExtraField(ClientID, i + 1);
                }
                LocalDataAccess.SaveClientExtraFields(ClientID, aFields);
            };
            if (Threaded)
                new System.Threading.Thread(() =>
                {
                    // A failure left to this thread would end the program: the loaded quote stays, the local fields as they were.
                    try { oSync(); }
                    catch (Exception ex) { System.Diagnostics.Trace.WriteLine("SyncClientData: " + ex.Message); }
                }) { IsBackground = true, Name = "SyncClientData" }.Start();
            else
                oSync();
        }

        /// <summary>Whether the server can be reached; the client works offline from its local store when not.</summary>
        public bool NetworkIsAvailable { get; set; }

        /// <summary>NetworkIsAvailable, as the vendor host names it.</summary>
        public bool NetworkIsAvaliable
        {
            get { return NetworkIsAvailable; }
        }

        /// <summary>The file, in the application's folder, the vendor remoting host writes its TCP port to for the vendor's system.</summary>
        public string VendorModePortFile { get; set; } = "VendorModePort.txt";

        /// <summary>The vendor systems the client starts for its quotes (the client's DealerVendorProcessList).</summary>
        public object VendorProcessList { get; set; }

        /// <summary>Whether the vendor remoting host is running a vendor system's request.</summary>
        public bool RunningRemoteVendorFunction { get; set; }

        /// <summary>The folder the application runs from.</summary>
        public string AppPath { get; set; } = System.AppDomain.CurrentDomain.BaseDirectory;

        /// <summary>
        /// What a quote's totals are priced with, for a user of this configuration: the client's tax
        /// code (null for none) and whether list prices are the customer's list price codes.
        /// </summary>
        public static TormeVex.Quotation.QuotePricingParams GetQuotePricingParams(TormeVex.Quotation.clsQuotation Quote, clsUser User,
            ZALDETIA.ApplicationConfiguration.clsApplicationConfiguration AppConfig, TormeVex.ClientTaxCode TaxCode, bool UseCustomerListPriceCodes)
        {
            return new TormeVex.Quotation.QuotePricingParams { TaxCode = TaxCode, UseCustomerListPriceCodes = UseCustomerListPriceCodes };
        }
    }
}
