using System;
using System.Data.SqlClient;
using System.IO;
using TormeVex.Quotation;
using WeltaRia.WebCommon;
using Xunit;
using ZALDETIA.ApplicationConfiguration;

namespace ZALDETIA.RemoteDataAccessSQL.Tests
{
    /// <summary>The server data access's branches on the stored row version and on the configured fields, before they reach the database (a SQL Server on this machine where none listens).</summary>
    public class ServerSettingsAndVersionsTests
    {
        private static RemoteDataAccessSQL Server(string sConfigAttributes)
        {
            string folder = Path.Combine(Path.GetTempPath(), "rdasql" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            try
            {
                File.WriteAllText(Path.Combine(folder, clsApplicationConfiguration.IPConfigFileName), "<configuration><config " + sConfigAttributes + " /></configuration>");
                RemoteDataAccessSQL server = new RemoteDataAccessSQL();
                server.Initialize("Data Source=127.0.0.1,1;Connect Timeout=2;User ID=sa;Password=none", new clsApplicationConfiguration(folder));
                return server;
            }
            finally
            {
                Directory.Delete(folder, true);
            }
        }

        /// <summary>A quote row's stored RowVersion (1 or 2), and the live build's version GarbeLia asks for, each go to their row loader, which opens the database; none is "unhandled".</summary>
        [Fact]
        public void LoadQuote_TakesEachStoredRowVersionToItsLoader()
        {
            RemoteDataAccessSQL server = Server(string.Empty);
            foreach (QuoteRowSchemaVersions version in new[] { (QuoteRowSchemaVersions)1, (QuoteRowSchemaVersions)2, QuoteRowSchemaVersions.clsLiveBuildVersion })
            {
                clsQuotation quote = new clsQuotation { QuotationID = Guid.NewGuid() };
                Assert.Throws<SqlException>(() => server.LoadQuote(ref quote, version));
            }
        }

        /// <summary>With no DuplicateClientCheckFields setting nothing is checked and the database is not opened; the setting's fields are sent to it.</summary>
        [Fact]
        public void CheckForDuplicateClients_ComparesTheConfiguredFieldsOnly()
        {
            ClientData client = new ClientData { ClientName = "Harbor Homes" };

            Assert.Empty(Server(string.Empty).CheckForDuplicateClients(client));
            Assert.Throws<SqlException>(() => Server("DuplicateClientCheckFields=\"Clients.ClientName, Clients.BillTo\"").CheckForDuplicateClients(client));
        }
    }
}
