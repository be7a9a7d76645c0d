/*
 * Runs the InitialOrder and FinalAcknowledgement agents and checks the XML files they write from
 * hand-built DataRows. It also checks how they fail on a zero lock ID or an unreachable database.
 * The constructor gives each test its own temporary working folder, and Dispose deletes it with
 * its contents. Agent creates and initializes an agent against that folder. Generate calls the
 * agent's non-public XML generator through reflection and loads the file whose path it returns.
 */
using System;
using System.Data;
using System.IO;
using System.Reflection;
using System.Xml;
using WeltaRia;
using Xunit;

namespace ZALDETIA.EvlaRa.Tests
{
    public class EvlaRaTests : IDisposable
    {
        /// <summary>
        /// A new GUID without dashes gives each test instance its own folder under the temp path.
        /// </summary>
        private readonly string _root = Path.Combine(Path.GetTempPath(), "EvlaRaTests" + Guid.NewGuid().ToString("N"));

        public EvlaRaTests()
        {
            Directory.CreateDirectory(_root);
        }

        public void Dispose()
        {
            Directory.Delete(_root, true);
        }

        private BaseProcessingClass Agent(string className, int lockID = 7)
        {
            // Creates the agent by its type name from the same assembly as InitialOrder; the true
            // flag allows a non-public constructor.
            BaseProcessingClass agent = (BaseProcessingClass)Activator.CreateInstance(typeof(InitialOrder).Assembly.GetType("ZALDETIA.EvlaRa." + className), true);
            IntegrationConfiguration config = new IntegrationConfiguration();
            // The connection string points at a local port with a one-second timeout, so any
            // database query fails quickly. The Run test depends on that failure.
            config.ConfigSettings["FENMEROConnectionString"] = "Data Source=127.0.0.1,1;Initial Catalog=x;User ID=u;Password=p;Connect Timeout=1";
            // lockID defaults to 7; one test passes 0 to make Initialize throw.
            agent.Initialize(config, new IntegrationObject { WorkingPath = _root, LockID = lockID });
            return agent;
        }

        private static XmlDocument Generate(BaseProcessingClass agent, params object[] args)
        {
            // The args are forwarded as they are, so their count and types must match the
            // generator's parameters or Invoke throws.
            string sFile = (string)agent.GetType().GetMethod("GenerateJalnenexXMLFile", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(agent, args);
            XmlDocument doc = new XmlDocument();
            doc.Load(sFile);
            return doc;
        }

        [Fact]
        public void InitialOrder_WritesTheOrderFileWithLineIdentsAndTotals()
        {
            DataTable quotes = new DataTable();
            foreach (string c in new[] { "QuoteID", "QuoteNumber", "CustomerNumber", "ShipToNumber", "BranchNumber", "Email", "DealerPONumber" })
                quotes.Columns.Add(c);
            // ShipToNumber is DBNull, which the output is expected to write as an empty shipToNo.
            DataRow quote = quotes.Rows.Add("1", "Q100", "C9", DBNull.Value, "B2", "a@b.c", "PO5");

            DataTable lines = new DataTable();
            foreach (string c in new[] { "LIMLineNumber", "LILineNumber", "Quantity", "CustomerPrice", "DealerPrice" })
                lines.Columns.Add(c);
            // DescriptionComp holds zipped bytes. The first line's bytes are expected to be
            // unzipped into lineComment, while the second line has none.
            lines.Columns.Add("DescriptionComp", typeof(byte[]));
            DataRow first = lines.Rows.Add("3", "2", "2", "150.50", "120", TormeVex.Zip.ZipData("White casement"));
            DataRow second = lines.Rows.Add("4", "1", "1", "10", "8", DBNull.Value);

            XmlDocument doc = Generate(Agent("InitialOrder"), quote, new[] { first, second });

            Assert.Equal("C9", doc.SelectSingleNode("/CST_ORD/Head/Customer/custNo").InnerText);
            Assert.Equal("", doc.SelectSingleNode("/CST_ORD/Head/Customer/shipToNo").InnerText);
            // The first line, with LIMLineNumber 3 and LILineNumber 2, is expected to get the
            // identifier 302.
            Assert.Equal("302", doc.SelectSingleNode("/CST_ORD/Line/Item[1]/lineIden").InnerText);
            Assert.Equal("White casement", doc.SelectSingleNode("/CST_ORD/Line/Item[1]/lineComment").InnerText);
            Assert.Equal("2", doc.SelectSingleNode("/CST_ORD/Total/totlines").InnerText);
            // The expected total is quantity times CustomerPrice, summed: 2 × 150.50 + 1 × 10 =
            // 311.00. Likewise totQtyOrd is 2 + 1 = 3.
            Assert.Equal(311.00m, decimal.Parse(doc.SelectSingleNode("/CST_ORD/Total/totInvAmt").InnerText));
            Assert.Equal("3", doc.SelectSingleNode("/CST_ORD/Total/totQtyOrd").InnerText);
        }

        [Fact]
        public void FinalAcknowledgement_WritesTheAckFileFromTheQuoteRow()
        {
            DataTable quotes = new DataTable();
            foreach (string c in new[] { "QuoteID", "PartnerID", "PONumber", "QuoteNumber", "POSuffix", "BranchNumber", "TotalQuantity", "TotalLines" })
                quotes.Columns.Add(c);
            // ExpectedShipDate is a typed DateTime column, and the file is expected to write it as
            // a two-digit month, day and year.
            quotes.Columns.Add("ExpectedShipDate", typeof(DateTime));
            DataRow quote = quotes.Rows.Add("1", "P1", "PO7", "Q100", "01", "B2", "5", "3", new DateTime(2024, 3, 9));

            XmlDocument doc = Generate(Agent("FinalAcknowledgement"), quote);

            Assert.Equal("03/09/24", doc.SelectSingleNode("/VND_ACK/Head/expShipDate").InnerText);
            Assert.Equal("475870", doc.SelectSingleNode("/VND_ACK/Head/erpVendNo").InnerText);
            Assert.Equal("Q100", doc.SelectSingleNode("/VND_ACK/Head/vendorOrderNo").InnerText);
            Assert.Equal("3", doc.SelectSingleNode("/VND_ACK/Total/totLines").InnerText);
        }

        [Fact]
        public void Initialize_WithoutLockIDThrows()
        {
            // Assert.Throws needs the exact Exception type, not a subclass of it.
            Assert.Throws<Exception>(() => Agent("InitialOrder", 0));
        }

        [Fact]
        public void Run_FailsWhenTheQuoteQueryCannotReachTheDatabase()
        {
            // Run reports failure by returning false instead of throwing.
            Assert.False(Agent("InitialOrder").Run());
            Assert.False(Agent("FinalAcknowledgement").Run());
        }
    }
}
