/*
 * Tests LineItemMasterManager against two kinds of data access. Server is a RemoteDataAccessSQL
 * subclass that records each AddSmartLineItemMaster call and returns a settable result. LocalStore
 * builds clsDataAccess over a fresh SQLite file in a temporary folder. Each test builds masters
 * with Master, hands the data access to a new manager, and checks the return value against what
 * reached the server, the reloaded quote or the save folder.
 */
using System;
using System.Collections.Generic;
using System.Data.SQLite;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using TormeVex.Brands;
using TormeVex.Quotation;
using WeltaRia.WebCommon;
using Xunit;
using ZALDETIA.IDataAccess;
using ZALDETIA.LocalDataAccess;

namespace ZALDETIA.ZALDETIAManager.Tests
{
    public class LineItemMasterManagerTests
    {
        /// <summary>The dealer's local store: a SQLite database and a save folder made for the test.</summary>
        private sealed class LocalStore : IDisposable
        {
            /// <summary>
            /// A fresh GUID keeps every store in its own folder. The trailing separator lets file
            /// names be appended by plain concatenation, as the constructor does for the database
            /// file.
            /// </summary>
            public readonly string Folder = Path.Combine(Path.GetTempPath(), "manager" + Guid.NewGuid().ToString("N")) + Path.DirectorySeparatorChar;
            public readonly clsDataAccess Access;

            public LocalStore()
            {
                Directory.CreateDirectory(Folder);
                string file = Folder + "BrabeRen.db3";
                using (SQLiteConnection connection = new SQLiteConnection(DBFactory.GetConnectionString(BrandDatabaseType.SqlLite, file, null)))
                {
                    connection.Open();
                    new SQLiteCommand("CREATE TABLE QuotesToQuotes (ParentQuoteID GUID, ChildQuoteID GUID, comment TEXT, Parentquotenumber TEXT, Childquotenumber TEXT, ChildType INT)", connection).ExecuteNonQuery();
                }
                Access = new clsDataAccess(BrandDatabaseType.SqlLite, file, Folder, Guid.NewGuid(), null, null);
            }

            public void Dispose()
            {
                // Pooled SQLite connections can keep the database file open, so the pools are
                // cleared first to let the recursive delete remove it.
                SQLiteConnection.ClearAllPools();
                Directory.Delete(Folder, true);
            }
        }

        /// <summary>The server database, which takes masters one by one.</summary>
        private class Server : ZALDETIA.RemoteDataAccessSQL.RemoteDataAccessSQL
        {
            /// <summary>
            /// Holds one argument array per AddSmartLineItemMaster call, in parameter order, so a
            /// test can compare a whole call at once.
            /// </summary>
            public readonly List<object[]> Sent = new List<object[]>();
            public bool Saves = true;
            public override bool DeleteLineItemMaster(Guid oIMid, Guid QuoteID) { return false; }
            public override bool AddSmartLineItemMaster(Guid QuoteID, clsLineItemMaster oIM, Guid quoteHistoryID, bool ForceSaveAllLines, DateTime? quoteLastModified, HistoryAction? overrideHistoryAction, QuoteHashCodeTypeVersion? quoteHashCodeTypeVersion)
            {
                Sent.Add(new object[] { QuoteID, oIM, quoteHistoryID, ForceSaveAllLines, quoteLastModified, overrideHistoryAction, quoteHashCodeTypeVersion });
                return Saves;
            }
        }

        /// <summary>
        /// Builds a master with the given number of blank line items; zero gives the empty master
        /// that Add refuses.
        /// </summary>
        private static clsLineItemMaster Master(int lines)
        {
            clsLineItemMaster master = new clsLineItemMaster();
            for (int i = 0; i < lines; i++) master.LineItems.Add(new clsLineItem());
            return master;
        }

        [Fact]
        public void ManufacturerSendsTheMasterToTheServer()
        {
            Server server = new Server();
            Guid quoteID = Guid.NewGuid();
            clsLineItemMaster master = Master(2);
            Assert.True(new LineItemMasterManager(server).Add(quoteID, master, true, QuoteHashCodeTypeVersion.Version1));
            object[] sent = server.Sent.Single();
            // Add passes the quote ID, the same master instance and the hash version through. It
            // sends an empty history ID, ForceSaveAllLines false and no date or history action.
            Assert.Equal(new object[] { quoteID, master, Guid.Empty, false, null, null, QuoteHashCodeTypeVersion.Version1 }, sent);

            // A save the server refuses, or any other data access, which sends nothing, reports failure.
            server.Saves = false;
            Assert.False(new LineItemMasterManager(server).AddSmart(quoteID, master, Guid.Empty, null, null));
            using (LocalStore store = new LocalStore())
            {
                // The local store answers AddSmart with false and leaves no file named after the
                // quote ID in its folder.
                Assert.False(new LineItemMasterManager(store.Access).AddSmart(quoteID, master, Guid.Empty, null, null));
                Assert.Empty(Directory.GetFiles(store.Folder, quoteID + "*"));
            }
        }

        [Fact]
        public void DealerSavesTheWholeQuoteWithTheMasterAdded()
        {
            using (LocalStore store = new LocalStore())
            {
                clsQuotation quote = new clsQuotation { QuotationID = Guid.NewGuid() };
                clsLineItemMaster first = Master(1);
                quote.AddLineItemMaster(first);
                Guid history;
                // The quote is first stored with one master. Add must keep that master first and
                // append the new one after it, with all three of its lines, as the reload checks.
                store.Access.AddSmartQuote(quote, Guid.Empty, out history);

                clsLineItemMaster added = Master(3);
                Assert.True(new LineItemMasterManager(store.Access).Add(quote.QuotationID, added, false, QuoteHashCodeTypeVersion.Initial));
                clsQuotation stored = new clsQuotation { QuotationID = quote.QuotationID };
                Assert.True(store.Access.LoadQuote(ref stored));
                Assert.Equal(new[] { first.LineItemMasterID, added.LineItemMasterID }, stored.LineItemMasters.Select(m => m.LineItemMasterID));
                Assert.Equal(3, stored.LineItemMasters[1].LineItemCount());
            }
        }

        [Fact]
        public void AMasterWithoutLinesIsRefusedWithAWarning()
        {
            using (LocalStore store = new LocalStore())
            {
                int warnings = 0;
                // A Windows Forms timer ticks on the message loop, which the modal warning keeps
                // running while Add is blocked. The tick can therefore close the box and let Add
                // return. OpenForms is copied to a list first because closing a form changes that
                // collection.
                Timer timer = new Timer { Interval = 50 };
                timer.Tick += delegate
                {
                    foreach (Form box in Application.OpenForms.Cast<Form>().ToList())
                    {
                        warnings++;
                        box.Close();
                    }
                };
                timer.Start();
                bool added = new LineItemMasterManager(store.Access).Add(Guid.NewGuid(), Master(0), false, QuoteHashCodeTypeVersion.Initial);
                timer.Stop();
                Assert.False(added);
                Assert.Equal(1, warnings);
                // "*-*" matches any file name holding a hyphen, such as a GUID-named save; the
                // database file has none.
                Assert.Empty(Directory.GetFiles(store.Folder, "*-*"));
            }
        }

        [Fact]
        public void WithoutDataAccessNothingIsDoneAndDeletesGoThroughIt()
        {
            // With null data access, Add, AddSmart and Delete each return false instead of
            // throwing.
            LineItemMasterManager none = new LineItemMasterManager(null);
            Assert.False(none.Add(Guid.NewGuid(), Master(1), true, QuoteHashCodeTypeVersion.Initial));
            Assert.False(none.AddSmart(Guid.NewGuid(), Master(1), Guid.Empty, null, null));
            Assert.False(none.Delete(Guid.NewGuid(), Guid.NewGuid()));

            using (LocalStore store = new LocalStore())
            {
                // Deleting IDs the local store has never seen still reports success.
                Assert.True(new LineItemMasterManager(store.Access).Delete(Guid.NewGuid(), Guid.NewGuid()));
            }
        }
    }
}
