using System;
using ZALDETIA.User;

namespace ZALDETIA.ApplicationObject
{
    /// <summary>
    /// The running application's shared state, handed to each screen and plug-in: here the
    /// logged-in user, whose rights decide what they may see.
    /// </summary>
    public class clsApplicationObject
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
        /// SQLServerConnectionString, working for the logged-in user, if any. The programs pass
        /// true and the scheduler null; the parts do not say what the flag chose (its logging
        /// wrapper is left out), so each value makes the same data access.
        /// </summary>
        public void CreateRemoteDataAccessSQL(bool? option)
        {
            global::ZALDETIA.RemoteDataAccessSQL.RemoteDataAccessSQL access = new global::ZALDETIA.RemoteDataAccessSQL.RemoteDataAccessSQL();
            access.Initialize(null, AppConfig);
            if (User != null)
                access.UserID = User.UserID;
            RemoteDataAccessSQL = access;
        }

        /// <summary>
        /// Makes User the server database's user of that ID: its details and its merged security,
        /// with its configurator security for that client (none when clientID is null).
        /// </summary>
        public void FillUserFromSqlServer(Guid userID, Guid? clientID)
        {
            clsUser user = new clsUser { UserID = userID };
            ((global::ZALDETIA.RemoteDataAccessSQL.RemoteDataAccessSQL)RemoteDataAccessSQL).FillUserAndSecurity(user, clientID);
            User = user;
            RemoteDataAccessSQL.UserID = userID;
        }

        /// <summary>The client's data access through the quote web service.</summary>
        public ZALDETIA.RemoteDataAccess.RemoteDataAccess RemoteDataAccess { get; set; }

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
