/*
 * Drives CydeTro's programming points through the client's event hooks against a temporary
 * install: a SQLite database with one client, an app config naming the plug-in's assembly and
 * class, and the plug-in's encrypted settings in a folder made current. Each test builds quotes
 * with Quote and fires BeforeQuoteOpen and AfterQuoteOpen before any save, order, copy or edit
 * hook, then checks the quote, its header XML or the Milenix file the plug-in writes. Manufacturer
 * tests swap DataAccess for ServerData, which answers shipping and discount lookups with fixed
 * values over the same database. Dialogs are answered through MessageBoxCloser, and the tests
 * match the texts it returns against the expected refusals.
 */
using System;
using System.Data;
using System.Data.Common;
using System.IO;
using System.Windows.Forms;
using System.Xml;
using TormeVex;
using TormeVex.Brands;
using TormeVex.NameValue;
using TormeVex.Quotation;
using TormeVex.Security;
using WeltaRia.ProgrammingPoints;
using Xunit;
using ZALDETIA.IDataAccess;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.ApplicationObject;
using ZALDETIA.LocalDataAccess;
using ZALDETIA.User;

namespace CydeTro.Tests
{
    /// <summary>
    /// CydeTro's programming points as the client loads them (the assembly and class its
    /// configuration names) and starts them, for a dealer user whose client is in the local database.
    /// </summary>
    /// <summary>
    /// The server's answers a manufacturer's quote reads: the client's default ship address and its
    /// shipping method, and the client's discount code CDR-SPR026 (5% on the whole quote).
    /// </summary>
    class ServerData : clsDataAccess, IDataAccess
    {
        /// <summary>
        /// IDs made once per run: Method is the client's default shipping method in
        /// GetClientShipping, and Overnight is the method the express-line test expects its
        /// shipping answer to pick.
        /// </summary>
        public static readonly Guid Method = Guid.NewGuid();
        public static readonly Guid Overnight = Guid.NewGuid();
        /// <summary>
        /// The same ID links the client's discount in GetDiscountsForClient to its description in
        /// GetAllDiscounts.
        /// </summary>
        static readonly Guid Discount = Guid.NewGuid();

        /// <summary>
        /// Works over the same SQLite file and folder as the local data access, so any lookup not
        /// redeclared here still goes to the base class and reads the test's database.
        /// </summary>
        public ServerData(string database, string folder) : base(BrandDatabaseType.SqlLite, database, folder, Guid.Empty, new LocalDataAccessConfiguration(), new CacheOptions()) { }

        /// <summary>
        /// Because the class lists IDataAccess again, interface calls map to these public new
        /// methods rather than to the base ones; a call made through a clsDataAccess reference
        /// still reaches the base.
        /// </summary>
        public new DataSet GetClientShipping(Guid ClientID)
        {
            DataTable addresses = new DataTable();
            foreach (string column in new[] { "Name", "Address1", "Address2", "Address3", "City", "State", "Zip" })
                addresses.Columns.Add(column);
            addresses.Columns.Add("DefaultShipAddress", typeof(int));
            addresses.Columns.Add("DefaultShippingMethodID", typeof(Guid));
            // One address row, marked as default with 1 and carrying Method as its shipping
            // method; the order test types this same address in as an override.
            addresses.Rows.Add("Acme Windows", "12 Main St", "", "", "Springfield", "IL", "62701", 1, Method);
            DataSet data = new DataSet();
            data.Tables.Add(addresses);
            return data;
        }

        /// <summary>
        /// Returns both methods whatever the arguments, so the express-line answer has to resolve
        /// to Overnight rather than falling back to the client's default Method.
        /// </summary>
        public new ShippingMethodList GetShippingMethods(Guid? ClientShippingID, bool OnlyVisibleToConsumer)
        {
            return new ShippingMethodList { new TormeVex.Scheduling.ShippingMethod { ShippingMethodID = Method, Name = "Common Carrier" },
                new TormeVex.Scheduling.ShippingMethod { ShippingMethodID = Overnight, Name = "Express - Overnight" } };
        }

        public new DiscountInfoList GetDiscountsForClient(Guid ClientID, DateTime EffectiveDate)
        {
            // A quote-level code at 0.05, i.e. 5%: on a line with list price 1000 less a 200
            // Dealer discount it comes to 40.
            return new DiscountInfoList { new DiscountInfo("CDR-SPR026", 0.05f, Discount, DiscountInfo.DiscountSourceEnum.Quote, new DiscountBucketList()) };
        }

        public new DiscountsList GetAllDiscounts()
        {
            // The description is XML whose Type, Quote, agrees with the source given in
            // GetDiscountsForClient.
            return new DiscountsList { new Discounts { DiscountID = Discount, Description = "<Discount><Description>Spring</Description><Type>Quote</Type></Discount>" } };
        }
    }

    public class ProgrammingPointsTests : IDisposable
    {
        /// <summary>
        /// xUnit makes a new instance for each test, so each test gets its own folder, set up by
        /// the constructor and removed by Dispose.
        /// </summary>
        readonly string m_sFolder = Path.Combine(Path.GetTempPath(), "cydetro" + Guid.NewGuid().ToString("N"));
        /// <summary>
        /// A fixed name in the temp folder rather than under m_sFolder; it is deleted before the
        /// plug-in starts and again in Dispose, so each test reads only the file its own start
        /// wrote.
        /// </summary>
        readonly string m_sMilenixFile = Path.Combine(Path.GetTempPath(), "TEST_MilenixDataTemp.xml.enc");
        readonly Guid m_gClient = Guid.NewGuid();
        /// <summary>
        /// Field initializers run before the constructor body, so this holds the folder that was
        /// current before the constructor switches to m_sFolder.
        /// </summary>
        readonly string m_sStartFolder = Environment.CurrentDirectory;
        readonly clsApplicationObject m_oAppObject;
        readonly AProgrammingPoints m_oPoints;

        public ProgrammingPointsTests()
        {
            Directory.CreateDirectory(m_sFolder);
            // The app config names the plug-in's assembly and class; ProgrammingPointsHelper
            // creates the plug-in from it below.
            File.WriteAllText(Path.Combine(m_sFolder, clsApplicationConfiguration.IPConfigFileName),
                "<config><settings ApplicationName=\"Quotes TEST\" ProgrammingPointAssembly=\"CydeTro\" ProgrammingPointClass=\"CydeTro.ProgrammingPoints\" /></config>");
            string sDatabase = Path.Combine(m_sFolder, "BrabeRen.db3");
            clsDataAccess oLocal = new clsDataAccess(BrandDatabaseType.SqlLite, sDatabase, m_sFolder + Path.DirectorySeparatorChar, Guid.Empty, new LocalDataAccessConfiguration(), new CacheOptions());
            oLocal.GetDBConnection().Dispose();
            using (DbConnection connection = oLocal.GetDBConnection())
            using (DbCommand command = connection.CreateCommand())
            {
                // The only client the local database knows, stored under m_gClient; every quote
                // built by Quote carries this ID.
                command.CommandText = "INSERT INTO Clients (ClientID, ClientName) VALUES (@ClientID, 'Acme Windows')";
                DbParameter parameter = command.CreateParameter();
                parameter.ParameterName = "@ClientID";
                parameter.Value = m_gClient;
                command.Parameters.Add(parameter);
                command.ExecuteNonQuery();
            }
            // The plug-in's settings, read from the current folder: a copy resets its PO number.
            new Encryption().Encrypt("<CONFIGURATION><Applications><Application Key='ProgrammingPoints'><QuoteHeader><Reset><Field Name='PONumber' OnCopy='true' /></Reset></QuoteHeader></Application></Applications>"
                + "<ConnectionSettings><ConnectionSetting Key='Test_Milenix' Server='localhost' Database='Milenix' /></ConnectionSettings>"
                + "<Credentials><Credential Key='FENMERODatabaseAdmin' UserID='reader' Password='secret' /></Credentials></CONFIGURATION>", Path.Combine(m_sFolder, "MilenixSettings.config.enc"));
            // Switched after the settings file has been written and before the plug-in is created
            // and launched, so its start finds the file.
            Environment.CurrentDirectory = m_sFolder;
            File.Delete(m_sMilenixFile);
            // LocalDataAccess and DataAccess start as the same object; the manufacturer tests
            // replace only DataAccess with ServerData.
            m_oAppObject = new clsApplicationObject { AppConfig = new clsApplicationConfiguration(m_sFolder), User = new clsUser { UserID = Guid.NewGuid() }, LocalDataAccess = oLocal, DataAccess = oLocal };
            m_oPoints = ProgrammingPointsHelper.CreateProgrammingPoints(m_oAppObject.AppConfig);
            // This launch hook writes the user's Milenix file, which the first test reads straight
            // after construction.
            m_oPoints.AfterLaunchBraberen(new AfterLaunchBraberenInfo(m_oAppObject));
        }

        public void Dispose()
        {
            // Restored before the folder is deleted, which undoes the constructor's change for the
            // next test.
            Environment.CurrentDirectory = m_sStartFolder;
            File.Delete(m_sMilenixFile);
            Directory.Delete(m_sFolder, true);
        }

        XmlDocument MilenixFile()
        {
            XmlDocument xDoc = new XmlDocument();
            // Reads the file afresh on each call, so a check made after a hook sees what that hook
            // wrote.
            xDoc.LoadXml(new Encryption().Decrypt(m_sMilenixFile));
            return xDoc;
        }

        clsQuotation Quote(params string[] series)
        {
            // Open quote Q-100 for the known client with an empty header; every Milenix lookup in
            // these tests selects by that number.
            clsQuotation oQuote = new clsQuotation { QuotationID = Guid.NewGuid(), QuoteNumber = "Q-100", ClientID = m_gClient, Status = QuoteStatus.Open, QuoteHeader = new clsQuoteHeader() };
            clsLineItemMaster oLine = new clsLineItemMaster();
            // Adds one line per series, all under a single line master; Quote() with no series
            // leaves that master empty for the test to fill.
            foreach (string sSeries in series)
                oLine.LineItems.Add(new clsLineItem { Series = sSeries, Category3 = string.Empty });
            oQuote.LineItemMasters.Add(oLine);
            return oQuote;
        }

        [Fact]
        public void TheClientLoadsThemAndTheirStartWritesTheUsersMilenixFile()
        {
            // The loaded class is the one the config names, and the login name uses the lower-case
            // form of the user's ID after the prefix.
            Assert.IsType<ProgrammingPoints>(m_oPoints);
            // A dealer of a test install is known to Milenix by its test membership.
            Assert.Equal("wtstestmembership:" + m_oAppObject.User.UserID.ToString().ToLower(), MilenixFile().SelectSingleNode("/Data/User/ExtranetLoginName").InnerText);
        }

        [Fact]
        public void AnOpenedQuoteIsListedInTheMilenixFileWithItsClientBranchAndSeries()
        {
            // Vivante appears twice; the file lists each series once, in first-seen order, giving
            // Vivante and then Forgent Doors.
            clsQuotation oQuote = Quote("Vivante", "Forgent Doors", "Vivante");
            Assert.True(m_oPoints.BeforeQuoteOpen(oQuote, m_oAppObject));
            Assert.True(m_oPoints.AfterQuoteOpen(oQuote, m_oAppObject));

            XmlNode xQuote = MilenixFile().SelectSingleNode("/Data/Quotes/Quote[@QuoteNumber='Q-100']");
            Assert.Equal("Acme Windows", xQuote.SelectSingleNode("QuoteAccountName").InnerText);
            // The quote sets no branch of its own, yet the test expects Bradedor as the shipping
            // branch written by the plug-in.
            Assert.Equal("Bradedor", xQuote.SelectSingleNode("QuoteShippingBranchName").InnerText);
            Assert.Equal(new[] { "Vivante", "Forgent Doors" }, Array.ConvertAll(new XmlNode[] { xQuote.SelectNodes("QuoteSeries/Series")[0], xQuote.SelectNodes("QuoteSeries/Series")[1] }, n => n.InnerText));

            // Opened again, the quote keeps one entry.
            m_oPoints.AfterQuoteOpen(oQuote, m_oAppObject);
            Assert.Equal(1, MilenixFile().SelectNodes("/Data/Quotes/Quote").Count);
        }

        [Fact]
        public void AQuoteOfAClientTheLocalDatabaseLacksIsListedWithNoAccountName()
        {
            clsQuotation oQuote = Quote("Vivante");
            // A client ID that is absent from the local Clients table.
            oQuote.ClientID = Guid.NewGuid();
            m_oPoints.BeforeQuoteOpen(oQuote, m_oAppObject);
            // For the unknown client the test expects no dialog at all, so the list of answered
            // dialogs is empty, and the account name is written as an empty string.
            Assert.Empty(MessageBoxCloser.Answer(() => m_oPoints.AfterQuoteOpen(oQuote, m_oAppObject), dialog => DialogResult.OK));
            Assert.Equal("", MilenixFile().SelectSingleNode("/Data/Quotes/Quote[@QuoteNumber='Q-100']/QuoteAccountName").InnerText);
        }

        [Fact]
        public void ALineQuantityOver99AndAMarketingLineOver10AreRefusedWithTheirMessages()
        {
            clsQuotation oQuote = Quote("Vivante");
            bool bAllowed = true;
            // 100 is the first refused quantity: the hook returns false and shows this message,
            // which Run returns.
            Assert.Equal("Line item quantity can be no larger than 99. Please copy the line for additional quanities.",
                MessageBoxCloser.Run(() => bAllowed = m_oPoints.BeforeLIQuantityChange(oQuote, oQuote.LineItemMasters[0], m_oAppObject, 100)));
            Assert.False(bAllowed);

            // A marketing line is held to 10.
            clsQuotation oMarketing = Quote("Marketing Items");
            bAllowed = true;
            Assert.Equal("Marketing and Sales Tools lines must have a quantity no greater than 10.",
                MessageBoxCloser.Run(() => bAllowed = m_oPoints.BeforeLIQuantityChange(oMarketing, oMarketing.LineItemMasters[0], m_oAppObject, 11)));
            Assert.False(bAllowed);
            // Exactly 10 is within the marketing limit and is allowed.
            Assert.True(m_oPoints.BeforeLIQuantityChange(oMarketing, oMarketing.LineItemMasters[0], m_oAppObject, 10));
        }

        [Fact]
        public void ACopyIsResetForMilenixAndLosesTheHeaderFieldsTheSettingsResetOnCopy()
        {
            // Configurable32 holds a date and Configurable25 a status; the copy hook is expected
            // to clear both.
            const string sHeader = "<QuoteHeaderXML><QuoteHeaderData><QuoteHeader><Configurable32 Name=\"Configurable32\" Value=\"03/02/2026 10:00:00\" /><Configurable25 Name=\"Configurable25\" Value=\"Rejected\" /></QuoteHeader></QuoteHeaderData></QuoteHeaderXML>";
            clsQuotation oCopy = Quote("Vivante");
            oCopy.QuoteHeader.QuoteHeaderXML = sHeader;
            oCopy.Custom2Tiny = 1;
            oCopy.PONumber = "PO-7";
            oCopy.LineItemMasters[0].LineItems[0].ShipDate = new DateTime(2026, 3, 9);

            // The source quote passed in is empty; only the copy's fields are checked.
            Assert.True(m_oPoints.AfterQuoteCopy(new AfterQuoteCopyOrAlternateInfo(m_oAppObject, Quote(), oCopy, false)));
            // Custom2Tiny goes from 1 to 0, the PO number (reset by the settings' OnCopy field) to
            // empty, and the line's ship date to DateTime.MinValue.
            Assert.Equal(0, oCopy.Custom2Tiny);
            Assert.Equal(string.Empty, oCopy.PONumber);
            Assert.Equal(DateTime.MinValue, oCopy.LineItemMasters[0].LineItems[0].ShipDate);
            XmlDocument xHeader = new XmlDocument();
            xHeader.LoadXml(oCopy.QuoteHeader.QuoteHeaderXML);
            // A cleared date is written as DateTime.MinValue in this format, not removed from the
            // header.
            Assert.Equal("01/01/0001 00:00:00", xHeader.SelectSingleNode("//Configurable32/@Value").Value);
            Assert.Equal(string.Empty, xHeader.SelectSingleNode("//Configurable25/@Value").Value);

            // The settings reset the PO number on a copy only.
            clsQuotation oAlternate = Quote("Vivante");
            oAlternate.QuoteHeader.QuoteHeaderXML = sHeader;
            oAlternate.PONumber = "PO-7";
            // The alternate goes through AfterCreateAlternate with the same header and PO number;
            // only PONumber is checked.
            Assert.True(m_oPoints.AfterCreateAlternate(new AfterQuoteCopyOrAlternateInfo(m_oAppObject, Quote(), oAlternate, false)));
            Assert.Equal("PO-7", oAlternate.PONumber);
        }

        [Fact]
        public void TheSaveWritesTheQuotesExtendedLeadTimeGroupsIntoItsHeader()
        {
            clsQuotation oQuote = Quote("Vivante");
            oQuote.QuoteHeader.QuoteHeaderXML = "<QuoteHeaderXML><QuoteHeaderData><QuoteHeader /></QuoteHeaderData></QuoteHeaderXML>";
            oQuote.quoteShippingInfo = new QuoteShippingInfo();
            oQuote.LineItemMasters[0].Quantity = 2;
            // The first master (quantity 2) names groups A and B in its Unit question group; the
            // second (quantity 3) names A under Service Information.
            oQuote.LineItemMasters[0].UnitConfiguration = "<window><questiongroups><questiongroup><name Value='Unit' /><questions><question><displayname Value='Extended Leadtime Group' /><currentstringvalue Value='A,B' /></question></questions></questiongroup></questiongroups></window>";
            clsLineItemMaster oService = new clsLineItemMaster { Quantity = 3, UnitConfiguration = "<window><questiongroups><questiongroup><name Value='Service Information' /><questions><question><displayname Value='Extended Leadtime Group' /><currentstringvalue Value='A' /></question></questions></questiongroup></questiongroups></window>" };
            oQuote.LineItemMasters.Add(oService);
            m_oPoints.BeforeQuoteOpen(oQuote, m_oAppObject);
            m_oPoints.AfterQuoteOpen(oQuote, m_oAppObject);

            Assert.True(m_oPoints.BeforeQuoteSaveEvent(new SaveQuoteInfo(m_oAppObject, oQuote, false)));
            XmlDocument xHeader = new XmlDocument();
            xHeader.LoadXml(oQuote.QuoteHeader.QuoteHeaderXML);
            // Each group sums the quantities of the masters that name it, A = 2 + 3 = 5 and B = 2,
            // and the pairs are joined by a bar.
            Assert.Equal("A=5|B=2", xHeader.SelectSingleNode("//Configurable28/@Value").Value);
        }

        [Fact]
        public void LinesOutOfDateOnlyForAHierarchyChangeAreIgnored()
        {
            clsQuotation oQuote = Quote();
            // A hierarchy-only reason is answered false, so it is ignored; a base price reason is
            // answered true.
            Assert.False(m_oPoints.LineItemsOutOfDate(new LineItemsOutOfDateInfo(m_oAppObject, oQuote, LineItemsOutOfDateReason.HierarchyPost2005)));
            Assert.True(m_oPoints.LineItemsOutOfDate(new LineItemsOutOfDateInfo(m_oAppObject, oQuote, LineItemsOutOfDateReason.BasePrice)));
        }
            [Fact]
        public void AnOrderToTheClientsDefaultAddressIsNotMarkedAsShippingElsewhere()
        {
            using (DbConnection connection = m_oAppObject.LocalDataAccess.GetDBConnection())
            using (DbCommand command = connection.CreateCommand())
            {
                // The order looks for old parts lines by the installed parts configurator.
                Guid gParts = Guid.NewGuid();
                // One Parts configurator and one version row under it, created in the local
                // database that the order hook reads.
                command.CommandText = "CREATE TABLE Configurators (ConfiguratorID TEXT, ConfiguratorType INT, ConfiguratorName TEXT, AssemblyName TEXT, ClassName TEXT);" +
                    "CREATE TABLE Versions (VersionID TEXT, ConfiguratorID TEXT, PKVersion INT, IncrementalPKType INT, WorkingPath TEXT);" +
                    "INSERT INTO Configurators VALUES (@Parts, 13, 'Parts', '', '');" +
                    "INSERT INTO Versions VALUES (@Version, @Parts, 1, 2, 'PK1');";
                DBFactory.AddParameterGuid(command, "@Parts", gParts, DataProviderType.SQLite);
                DBFactory.AddParameterGuid(command, "@Version", Guid.NewGuid(), DataProviderType.SQLite);
                command.ExecuteNonQuery();
            }
            // With a manufacturer user the plug-in makes the server lookups, which ServerData
            // answers from its fixed rows.
            m_oAppObject.User.Manufacturer = true;
            m_oAppObject.DataAccess = new ServerData(Path.Combine(m_sFolder, "BrabeRen.db3"), m_sFolder + Path.DirectorySeparatorChar);
            clsQuotation oQuote = Quote("Vivante");
            // A plain integration ID and a route code, which the order hook accepts.
            oQuote.ClientIntegrationID = "10452";
            oQuote.QuoteHeader.QuoteHeaderXML = "<QuoteHeaderXML><QuoteHeaderData><QuoteHeader><RouteCode Value='W12' /></QuoteHeader></QuoteHeaderData></QuoteHeaderXML>";
            // Typed in again as the client's record holds it.
            oQuote.quoteShippingInfo = new QuoteShippingInfo { AddressOverride = true, Name = "Acme Windows", Address1 = "12 Main St", Address2 = "", Address3 = "", City = "Springfield", State = "IL", PostalCode = "62701" };
            m_oPoints.BeforeQuoteOpen(oQuote, m_oAppObject);
            m_oPoints.AfterQuoteOpen(oQuote, m_oAppObject);

            // OK closes any dialog the order or the save shows; the save then writes
            // Configurable21 into the header.
            MessageBoxCloser.Answer(() =>
            {
                Assert.True(m_oPoints.BeforeQuoteOrder(new BeforeQuoteOrderParameters(m_oAppObject, oQuote)));
                m_oPoints.BeforeQuoteSaveEvent(new SaveQuoteInfo(m_oAppObject, oQuote, false));
            }, dialog => DialogResult.OK);
            XmlDocument xHeader = new XmlDocument();
            xHeader.LoadXml(oQuote.QuoteHeader.QuoteHeaderXML);
            // The typed-in override matches GetClientShipping's default row field by field, so the
            // quote is marked False, i.e. not shipping elsewhere.
            Assert.Equal("False", xHeader.SelectSingleNode("//Configurable21/@Value").Value);
        }
            [Fact]
        public void TheSaveRefusesAMixedVivanteQuoteANegativePriceAndAnOrderedQuoteWhoseShipDateChanged()
        {
            // Three quotes, each refused for its own reason: Vivante Windows and Doors mixed with
            // another series, a line of quantity 1 at dealer price -5, and an ordered quote with a
            // route code and a ship date.
            clsQuotation oMixed = Quote("Vivante Windows and Doors", "Forgent Doors");
            clsQuotation oNegative = Quote("Vivante");
            oNegative.LineItemMasters[0].Quantity = 1;
            oNegative.LineItemMasters[0].LineItems[0].DealerPrice = -5;
            clsQuotation oOrdered = Quote("Vivante");
            oOrdered.Status = QuoteStatus.Ordered;
            oOrdered.ShipDate = new DateTime(2026, 3, 9);
            oOrdered.QuoteHeader.QuoteHeaderXML = "<QuoteHeaderXML><QuoteHeaderData><QuoteHeader><RouteCode Value='W12' /></QuoteHeader></QuoteHeaderData></QuoteHeaderXML>";
            foreach (clsQuotation oQuote in new[] { oMixed, oNegative, oOrdered })
            {
                oQuote.QuotationName = "Kitchen";
                m_oPoints.BeforeQuoteOpen(oQuote, m_oAppObject);
                m_oPoints.AfterQuoteOpen(oQuote, m_oAppObject);
            }
            // Changed after the open hooks ran, so the save sees a ship date different from the
            // one the quote was opened with.
            oOrdered.ShipDate = new DateTime(2026, 3, 16);

            foreach (var refusal in new[] {
                Tuple.Create(oMixed, "Vivante Windows and Doors must be on their own quote to be ordered."),
                Tuple.Create(oNegative, "This quote contains lines that have a negative price."),
                Tuple.Create(oOrdered, "Quote Q-100 cannot be saved because it is already ordered.") })
            {
                bool bSaved = true;
                // The test expects one dialog per refusal, whose text contains the expected
                // message, and BeforeQuoteSave to return false.
                var seen = MessageBoxCloser.Answer(() => bSaved = m_oPoints.BeforeQuoteSave(new BeforeQuoteSaveParameter(m_oAppObject, refusal.Item1)), dialog => DialogResult.OK);
                Assert.False(bSaved);
                Assert.Contains(refusal.Item2, Assert.Single(seen));
            }
        }
            [Fact]
        public void AManufacturersQuoteDiscountCodeTakesItsPercentOfEachLinesDiscountedListPriceAndFollowsAnEditedLine()
        {
            m_oAppObject.User.Manufacturer = true;
            m_oAppObject.DataAccess = new ServerData(Path.Combine(m_sFolder, "BrabeRen.db3"), m_sFolder + Path.DirectorySeparatorChar);
            clsQuotation oQuote = Quote("Vivante");
            // The code is typed in lower case without the CDR- prefix and is still expected to
            // match CDR-SPR026.
            oQuote.QuoteHeader.QuoteHeaderXML = "<QuoteHeaderXML><QuoteHeaderData><QuoteHeader><Configurable41 Value='spr026' /></QuoteHeader></QuoteHeaderData></QuoteHeaderXML>";
            clsLineItem oLine = oQuote.LineItemMasters[0].LineItems[0];
            oLine.ListPrice = 1000;
            oLine.DealerPrice = 800;
            // One standard discount of 200: list price 1000 less 200 gives the 800 dealer price.
            oLine.Discounts.Add(new clsNameValueVisible("Dealer", "200", true));
            m_oPoints.BeforeQuoteOpen(oQuote, m_oAppObject);

            // The code's dialog is answered Yes: 5% of the list price less the standard discounts.
            MessageBoxCloser.Answer(() => m_oPoints.AfterQuoteOpen(oQuote, m_oAppObject), dialog =>
            {
                // The dialog's own Yes button is clicked before the closer returns OK.
                Button yes = FindButton(dialog, "Yes");
                yes.PerformClick();
                return DialogResult.OK;
            });
            clsNameValueVisible oCode = oLine.Discounts.Find(d => d.Name == "CDR-SPR026");
            Assert.True(oCode.Custom);
            // 5% of (1000 − 200) = 40, taken off the dealer price: 800 − 40 = 760, and the entry
            // is marked Custom.
            Assert.Equal(40, oCode.ValueD);
            Assert.Equal(760, oLine.DealerPrice);

            // The line edited to a higher list price: the code's amount follows it.
            oLine.ListPrice = 1200;
            m_oPoints.AfterEditLineItem(oQuote, oQuote.LineItemMasters[0], m_oAppObject);
            // 5% of (1200 − 200) = 50; the dealer price moves only by the change in the code's
            // amount: 760 + 40 − 50 = 750.
            Assert.Equal(50, oCode.ValueD);
            Assert.Equal(750, oLine.DealerPrice);
        }

        static Button FindButton(Control parent, string text)
        {
            foreach (Control child in parent.Controls)
            {
                // Depth-first search: a Button with matching text is returned, and any other
                // control is searched inside; returns null when no button has that text.
                Button found = child as Button != null && child.Text == text ? (Button)child : FindButton(child, text);
                if (found != null)
                    return found;
            }
            return null;
        }
            [Fact]
        public void AnOrderOver100KInTheSpring2017WindowTakes5PercentOnceAndItsOrderNoteIsWrittenOnce()
        {
            m_oAppObject.User.Manufacturer = true;
            m_oAppObject.DataAccess = new ServerData(Path.Combine(m_sFolder, "BrabeRen.db3"), m_sFolder + Path.DirectorySeparatorChar);
            clsQuotation oQuote = Quote("Vivante");
            oQuote.QuotationName = "Kitchen";
            oQuote.Status = QuoteStatus.Ordered;
            // First ordered and last configured inside the discount's date window.
            oQuote.FirstOrderDate = new DateTime(2017, 4, 3);
            oQuote.QuoteHeader.QuoteHeaderXML = "<QuoteHeaderXML><QuoteHeaderData><QuoteHeader><RouteCode Value='W12' /></QuoteHeader></QuoteHeaderData></QuoteHeaderXML>";
            oQuote.quoteShippingInfo = new QuoteShippingInfo();
            oQuote.LineItemMasters[0].UnitConfigLastModified = new DateTime(2017, 3, 30);
            clsLineItem oLine = oQuote.LineItemMasters[0].LineItems[0];
            oLine.Quantity = 1;
            // The manufacturer price of 120000 is over the 100000 threshold; the discount is taken
            // on the 90000 dealer price.
            oLine.ManufacturerPrice = 120000;
            oLine.DealerPrice = 90000;
            m_oPoints.BeforeQuoteOpen(oQuote, m_oAppObject);
            m_oPoints.AfterQuoteOpen(oQuote, m_oAppObject);

            // Asked whether to add the discount, the user says Yes; the quote is then saved twice.
            for (int i = 0; i < 2; i++)
                MessageBoxCloser.Answer(() =>
                {
                    // Yes answers the discount prompt on each of the two passes.
                    Assert.True(m_oPoints.BeforeQuoteSave(new BeforeQuoteSaveParameter(m_oAppObject, oQuote)));
                    m_oPoints.BeforeQuoteSaveEvent(new SaveQuoteInfo(m_oAppObject, oQuote, false));
                    m_oPoints.AfterQuoteSave(oQuote, m_oAppObject);
                }, dialog => DialogResult.Yes);

            // 5% of the 90000 dealer price is 4500, added once even though the quote is saved
            // twice; 90000 − 4500 = 85500.
            Assert.Equal(4500, oLine.Discounts.Find(d => d.Name == "2017Q2").ValueD);
            Assert.Equal(85500, oLine.DealerPrice);
            XmlDocument xHeader = new XmlDocument();
            xHeader.LoadXml(oQuote.QuoteHeader.QuoteHeaderXML);
            string sNotes = xHeader.SelectSingleNode("//comment/@Value").Value;
            Assert.Contains("Added 5% quote discount for orders over $100,000 list.", sNotes);
            // The first and last positions of the note are the same, so it appears only once.
            Assert.Equal(sNotes.IndexOf("Added 5%"), sNotes.LastIndexOf("Added 5%"));
        }
            [Fact]
        public void AnExpressLinesShipToAnswersBecomeTheQuotesShippingAddressAndMethod()
        {
            m_oAppObject.User.Manufacturer = true;
            m_oAppObject.DataAccess = new ServerData(Path.Combine(m_sFolder, "BrabeRen.db3"), m_sFolder + Path.DirectorySeparatorChar);
            clsQuotation oQuote = Quote("Vivante");
            oQuote.QuoteHeader.QuoteHeaderXML = "<QuoteHeaderXML><QuoteHeaderData><QuoteHeader /></QuoteHeaderData></QuoteHeaderXML>";
            oQuote.quoteShippingInfo = new QuoteShippingInfo();
            string sAnswers = "";
            // Each answer is keyed by its question ID, lower-cased, and marked visible.
            foreach (var answer in new[] { Tuple.Create("EA6EA820-2069-4E19-BB31-6FC4FF5BF674", "Jane Roe"), Tuple.Create("F10BA54C-7713-42F5-AD92-9E4E48AB91DC", "Roe Builders"),
                Tuple.Create("DE21074A-83FE-44E6-A3FF-15238D7441EA", "4 Oak Ave"), Tuple.Create("A1DF136F-4DEA-4228-A297-9F1A90276E56", "Madison"),
                Tuple.Create("11087BD7-50D1-4544-8053-8584FF7E0B25", "Overnight") })
                sAnswers += "<question><id Value='" + answer.Item1.ToLower() + "' /><visible Value='True' /><currentstringvalue Value='" + answer.Item2 + "' /></question>";
            // The answers sit deep inside the window-group config of an express line with product
            // EXP and series Services.
            clsLineItemMaster oExpress = new clsLineItemMaster { Quantity = 1, UnitConfiguration = "<windowgroup><windowsets><windowset><windows><window><questiongroups><questiongroup><questions>" + sAnswers + "</questions></questiongroup></questiongroups></window></windows></windowset></windowsets></windowgroup>" };
            oExpress.LineItems.Add(new clsLineItem { ProductCode = "EXP", Series = "Services", Category3 = string.Empty });
            oQuote.LineItemMasters.Add(oExpress);
            m_oPoints.BeforeQuoteOpen(oQuote, m_oAppObject);
            m_oPoints.AfterQuoteOpen(oQuote, m_oAppObject);

            // OK answers any dialog the save shows while it copies the answers onto the quote.
            MessageBoxCloser.Answer(() => m_oPoints.BeforeQuoteSaveEvent(new SaveQuoteInfo(m_oAppObject, oQuote, false)), dialog => DialogResult.OK);
            // The name joins the company and contact answers as company / contact; the method
            // answer resolves to ServerData.Overnight on both the quote and the express line.
            Assert.Equal("Roe Builders / Jane Roe", oQuote.quoteShippingInfo.Name);
            Assert.Equal("4 Oak Ave", oQuote.quoteShippingInfo.Address1);
            Assert.Equal("Madison", oQuote.quoteShippingInfo.City);
            Assert.True(oQuote.quoteShippingInfo.AddressOverride);
            Assert.Equal(ServerData.Overnight, oQuote.ShippingMethodID);
            Assert.Equal(ServerData.Overnight, oExpress.LineItems[0].ShippingMethodID);
        }
            [Fact]
        public void AnOrderIsRefusedForAnAccountNotAuthorizedToOrderALineNotApprovedAndAPricingErrorTheUserDoesNotAccept()
        {
            clsQuotation oTwoStep = Quote("Vivante");
            // A suffixed integration ID; the loop below gives the other two quotes a plain 10452.
            oTwoStep.ClientIntegrationID = "10452-XY";
            clsQuotation oNotApproved = Quote("Vivante");
            oNotApproved.LineItemMasters[0].Quantity = 1;
            // The not-approved mark is on a child line, while the loop clears Category4 on each
            // top line.
            oNotApproved.LineItemMasters[0].LineItems[0].LineItems.Add(new clsLineItem { Series = "Vivante", Category3 = string.Empty, Category4 = "NOT APPROVED" });
            clsQuotation oPricingError = Quote("Vivante");
            oPricingError.LineItemMasters[0].Quantity = 1;
            // 150000 is over the 100000 line limit named in the message.
            oPricingError.LineItemMasters[0].LineItems[0].DealerPrice = 150000;
            foreach (clsQuotation oQuote in new[] { oTwoStep, oNotApproved, oPricingError })
            {
                oQuote.ClientIntegrationID = oQuote.ClientIntegrationID ?? "10452";
                oQuote.LineItemMasters[0].LineItems[0].Category4 = string.Empty;
                oQuote.QuoteHeader.QuoteHeaderXML = "<QuoteHeaderXML><QuoteHeaderData><QuoteHeader><RouteCode Value='W12' /></QuoteHeader></QuoteHeaderData></QuoteHeaderXML>";
                m_oPoints.BeforeQuoteOpen(oQuote, m_oAppObject);
                m_oPoints.AfterQuoteOpen(oQuote, m_oAppObject);
            }

            foreach (var refusal in new[] {
                Tuple.Create(oTwoStep, "The selected account is not authorized to place orders directly with Milenix."),
                Tuple.Create(oNotApproved, "This quote contains lines that are not approved."),
                Tuple.Create(oPricingError, "This quote contains at least one line priced over $100,000.") })
            {
                bool bOrdered = true;
                // No declines each dialog, and every refusal is expected to return false after a
                // single dialog.
                var seen = MessageBoxCloser.Answer(() => bOrdered = m_oPoints.BeforeQuoteOrder(new BeforeQuoteOrderParameters(m_oAppObject, refusal.Item1)), dialog => DialogResult.No);
                Assert.False(bOrdered);
                Assert.Contains(refusal.Item2, Assert.Single(seen));
            }
            bool bAccepted = false;
            // Answered Yes, the pricing error is accepted and the order goes ahead.
            MessageBoxCloser.Answer(() => bAccepted = m_oPoints.BeforeQuoteOrder(new BeforeQuoteOrderParameters(m_oAppObject, oPricingError)), dialog => DialogResult.Yes);
            Assert.True(bAccepted);
        }
            [Fact]
        public void ATestInstallsLeadTimeTrialQuoteGivesScreensAndHardwareTheirDaysOverTheUnitAndEachLineMasterItsLongest()
        {
            clsQuotation oQuote = Quote();
            oQuote.QuotationName = "LeadTimeTest kitchen";
            oQuote.QuoteHeader.QuoteHeaderXML = "<QuoteHeaderXML><QuoteHeaderData><QuoteHeader><RouteCode Value='W12' /></QuoteHeader></QuoteHeaderData></QuoteHeaderXML>";
            // The unit line has lead time 20 and holds a screen and a handle as child lines.
            clsLineItem oUnit = new clsLineItem { Series = "Vivante", Category2 = "Unit", Category3 = string.Empty, LeadTime = 20 };
            clsLineItem oScreen = new clsLineItem { ProductCode = "Screen", Category3 = string.Empty };
            clsLineItem oHandle = new clsLineItem { ProductCode = "HANDLE", Category3 = string.Empty };
            oUnit.LineItems.Add(oScreen);
            oUnit.LineItems.Add(oHandle);
            oQuote.LineItemMasters[0].LineItems.Add(oUnit);
            clsLineItem oHardware = new clsLineItem { Series = "Parts", Category2 = "Hardware", Category3 = string.Empty, ProductCode = "HARDWARE" };
            clsLineItemMaster oParts = new clsLineItemMaster();
            oParts.LineItems.Add(oHardware);
            oQuote.LineItemMasters.Add(oParts);
            m_oPoints.BeforeQuoteOpen(oQuote, m_oAppObject);
            m_oPoints.AfterQuoteOpen(oQuote, m_oAppObject);

            Assert.True(m_oPoints.BeforeQuoteSave(new BeforeQuoteSaveParameter(m_oAppObject, oQuote)));
            // Screen 20 + 15 = 35 and handle 20 + 10 = 30; the line master takes its longest line,
            // 35.
            Assert.Equal(35, oScreen.LeadTime);
            Assert.Equal(30, oHandle.LeadTime);
            Assert.Equal(35, oQuote.LineItemMasters[0].LeadTime);
            // Hardware on its own master gets 10, and that master's longest is also 10.
            Assert.Equal(10, oHardware.LeadTime);
            Assert.Equal(10, oParts.LeadTime);
        }
    }
}
