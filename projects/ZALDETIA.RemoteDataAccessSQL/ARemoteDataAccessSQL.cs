using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using TormeVex;
using TormeVex.NameValue;
using TormeVex.Quotation;
using ZALDETIA.ApplicationConfiguration;
using WeltaRia.WebCommon;

namespace ZALDETIA.IDataAccess
{
    /// <summary>
    /// The server database's data access: what RemoteDataAccessSQL does, as its callers
    /// reach it through the app object. Initialize sets the connection string that every call uses.
    /// </summary>
    public abstract partial class ARemoteDataAccessSQL : IDataAccess, IMessagesDataAccess, System.IDisposable
    {
        /// <summary>The server database's connection string, set by Initialize.</summary>
        public string ConnectionString { get; private set; }

        /// <summary>The application configuration handed to Initialize (may be null).</summary>
        public clsApplicationConfiguration AppConfig { get; private set; }

        /// <summary>The settings of this data access's database read so far, by name (a PK vendor's client database keeps its own, as RemoteDataAccessSQL reads them).</summary>
        protected GlobalSettings GlobalSettings { get; } = new GlobalSettings();

        /// <summary>Whether quotes are saved in the latest database schema version.</summary>
        public bool SwitchToLatestDBSchemaVersion { get; set; }

        /// <summary>Saves the master and those of its lines that changed (all when ForceSaveAllLines) into the quote.</summary>
        public abstract bool AddSmartLineItemMaster(Guid QuoteID, clsLineItemMaster oIM, Guid quoteHistoryID, bool ForceSaveAllLines, DateTime? quoteLastModified, HistoryAction? overrideHistoryAction, QuoteHashCodeTypeVersion? quoteHashCodeTypeVersion);

        /// <summary>
        /// Connects to the database at overrideDataBaseLocation, or, when that is empty, to the
        /// configuration's SQLServerConnectionString.
        /// </summary>
        public virtual void Initialize(string overrideDataBaseLocation, clsApplicationConfiguration appConfig)
        {
            AppConfig = appConfig;
            ConnectionString = string.IsNullOrEmpty(overrideDataBaseLocation) && appConfig != null ? appConfig.SQLServerConnectionString : overrideDataBaseLocation;
        }
    }
}
