/*
 * Runs OrderIntegration.RunIntegration on a quote with two packages, built fresh by Integration
 * for each call. It checks the CSV written, the file name chosen and the reasons given for
 * refusing. The remote SQL data access is a Moq mock, set up only where a test needs the server's
 * quote number. Dispose deletes the export folder only when a run created it.
 */
using System;
using System.IO;
using Moq;
using TormeVex;
using TormeVex.Quotation;
using WeltaRia;
using Xunit;
using ZALDETIA.ApplicationObject;
using ZALDETIA.IDataAccess;
using ZALDETIA.User;

public class OrderIntegrationTests : IDisposable
{
    private readonly string m_sFolder = Path.Combine(Path.GetTempPath(), "WeltaRiaExport" + Guid.NewGuid().ToString("N"));
    private readonly Mock<ARemoteDataAccessSQL> m_oServer = new Mock<ARemoteDataAccessSQL>();

    public void Dispose()
    {
        if (Directory.Exists(m_sFolder))
            Directory.Delete(m_sFolder, true);
    }

    private OrderIntegration Integration(string quoteNumber, bool manufacturer)
    {
        clsQuotation quote = new clsQuotation { QuotationID = Guid.NewGuid(), QuoteNumber = quoteNumber };
        clsLineItemMaster first = new clsLineItemMaster { Number = 1 };
        first.LineItems.Add(new clsLineItem { ProductCode = "W-100", Description = "Casement", Room = "Kitchen", Quantity = 2, DealerPrice = 101.5, CustomerPrice = 150.25,
            LINotes = "<notes><note1>Paint, white</note1></notes>" });
        clsLineItemMaster second = new clsLineItemMaster { Number = 2 };
        clsLineItem custom = new clsLineItem { ProductCode = "TRIM", Description = "Trim", Quantity = 12, ConfiguratorType = ConfiguratorTypes.CustomLineItem,
            LINotes = "<notes><note1><part><text>Cut</text></part><part><text>to fit</text></part></note1></notes>" };
        // ExtraFields[0] gives this line's unit, FT; the first line has none and comes out as EA.
        custom.ExtraFields[0] = "FT";
        second.LineItems.Add(custom);
        quote.LineItemMasters.Add(first);
        quote.LineItemMasters.Add(second);
        clsApplicationObject app = new clsApplicationObject { User = new clsUser { Manufacturer = manufacturer }, RemoteDataAccessSQL = m_oServer.Object };
        return new OrderIntegration { Quote = quote, AppObject = app };
    }

    private string[] Run(OrderIntegration integration, string fileName)
    {
        string error;
        // The error text serves as the assertion's message, and success must leave it empty, not
        // null.
        Assert.True(integration.RunIntegration(m_sFolder, out error), error);
        Assert.Equal(string.Empty, error);
        return File.ReadAllLines(Path.Combine(m_sFolder, fileName));
    }

    [Fact]
    public void ExportWritesEveryLineOfEveryPackageWithItsNoteAndUnit()
    {
        string[] rows = Run(Integration("Q-7", false), "Q-7.csv");

        Assert.Equal(3, rows.Length);
        // In the header's order, the row has the customer price 150.25 as unit price and the
        // dealer price as cost with three decimals. The note, with its comma turned into a space,
        // sits under header comments, the room under line comments, and the package number is 1.
        Assert.Equal("1,W-100,Casement,,150.25,EA,2,101.500,,Paint  white,Kitchen,1,", rows[1]);
        // The custom line has no prices, giving 0.00 and 0.000, and its two note parts are joined
        // as Cut to fit with a trailing space.
        Assert.Equal("2,TRIM,Trim,,0.00,FT,12,0.000,,Cut to fit ,,2,", rows[2]);
    }

    [Fact]
    public void ManufacturerExportsAnUnsavedQuoteUnderTheServersNumber()
    {
        OrderIntegration integration = Integration("", true);
        // The quote number is empty, so the manufacturer's export asks the server and names the
        // file S-42.csv.
        m_oServer.Setup(s => s.GetQuoteNumber(integration.Quote.QuotationID)).Returns("S-42");

        Assert.Equal(3, Run(integration, "S-42.csv").Length);
    }

    [Fact]
    public void ExportIsRefusedWithItsReason()
    {
        string error;
        Assert.False(Integration("Q-7", false).RunIntegration(null, out error));
        Assert.Equal("Export path is not set", error);

        // Neither a dealer nor a manufacturer whose server has no number may export an unsaved quote.
        Assert.False(Integration(null, false).RunIntegration(m_sFolder, out error));
        Assert.Equal("Must save quote to server before exporting.", error);
        // An empty number from the server is refused just like a missing one.
        m_oServer.Setup(s => s.GetQuoteNumber(It.IsAny<Guid>())).Returns("");
        Assert.False(Integration("", true).RunIntegration(m_sFolder, out error));
        Assert.Equal("Must save quote to server before exporting.", error);

        // A failure while building the file comes back as the message.
        OrderIntegration integration = Integration("Q-7", false);
        // A null product code makes building the file fail; the test expects false, a message, and
        // no file left behind.
        integration.Quote.LineItemMasters[0].LineItems[0].ProductCode = null;
        Assert.False(integration.RunIntegration(m_sFolder, out error));
        Assert.False(string.IsNullOrEmpty(error));
        Assert.False(File.Exists(Path.Combine(m_sFolder, "Q-7.csv")));
    }
}
