using System;
using System.Data;
using System.Data.Common;
using TormeVex;
using TormeVex.NameValue;

namespace ZALDETIA.LocalDataAccess
{
    /// <summary>The local store's answers to the test harness's client members: it keeps no price books, client preferences or markup types.</summary>
    public partial class clsDataAccess
    {
        /// <summary>None: price books are kept on the server.</summary>
        public clsPriceBookList GetPriceBooks(bool ShowAll, Guid ClientID, DateTime effectiveDate)
        {
            return new clsPriceBookList();
        }

        /// <summary>Empty preferences: the local store keeps none for a client.</summary>
        public TormeVex.Preferences.QuotingPreferences GetClientPreferences(Guid ClientID)
        {
            return new TormeVex.Preferences.QuotingPreferences();
        }

        /// <summary>The default markup type: the local store keeps none for a client.</summary>
        public TormeVex.Quotation.MarkupTypes GetClientMarkupType(Guid ClientID)
        {
            return default(TormeVex.Quotation.MarkupTypes);
        }

        /// <summary>The user's clients (the local Clients table holds no active flag, so the filter keeps all).</summary>
        public NameGUIDList GetClientsForUser(Guid UserID, bool bManufacturer, bool DisplayIntegrationID, ClientFilter filter)
        {
            var clients = new NameGUIDList();
            foreach (NameGUID client in GetClientsForUser(UserID, bManufacturer, DisplayIntegrationID))
                clients.Add(client);
            return clients;
        }

        /// <summary>
        /// The local Clients rows whose fields equal each search's text (a field the table lacks
        /// matches none); the local table holds no active flag, so the filter keeps all.
        /// </summary>
        public DataSet GetAllClients(bool IsManufacturer, ClientFilter filter, SqlSearchList searchFields)
        {
            DataTable table = new DataTable("Clients");
            lock (m_oLockObject)
            {
                using (DbConnection connection = GetDBConnection())
                using (DbCommand command = Command("SELECT * FROM Clients", connection, new object[0]))
                using (DbDataReader reader = command.ExecuteReader())
                    table.Load(reader);
            }
            foreach (DataRow row in table.Select())
                if (searchFields != null && searchFields.Exists(search => !table.Columns.Contains(search.FieldName) || row[search.FieldName].ToString() != search.Search))
                    row.Delete();
            table.AcceptChanges();
            DataSet clients = new DataSet();
            clients.Tables.Add(table);
            return clients;
        }
    }
}
