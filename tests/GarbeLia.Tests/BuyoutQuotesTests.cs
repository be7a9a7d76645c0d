using System;
using System.Collections.Generic;
using TormeVex;
using TormeVex.Quotation;
using WeltaRia.WebCommon;
using Xunit;
using ZALDETIA.ApplicationObject;
using ZALDETIA.IDataAccess;

namespace GarbeLia.Tests
{
    /// <summary>
    /// A parent's buyouts are its child quotes linked with the comment "buyout", loaded from the
    /// server; a loaded quote that is not a live child stops there, before its lines are read.
    /// </summary>
    public class BuyoutQuotesTests
    {
        /// <summary>The server database: the quotes it holds, and the loads asked of it.</summary>
        private class Server : ZALDETIA.RemoteDataAccessSQL.RemoteDataAccessSQL
        {
            public readonly Dictionary<Guid, clsQuotation> Quotes = new Dictionary<Guid, clsQuotation>();
            public readonly List<QuoteRowSchemaVersions> Loads = new List<QuoteRowSchemaVersions>();

            public override bool LoadQuote(ref clsQuotation oQD, QuoteRowSchemaVersions Version)
            {
                Loads.Add(Version);
                clsQuotation stored = Quotes[oQD.QuotationID];
                oQD.ChildType = stored.ChildType;
                oQD.Status = stored.Status;
                return true;
            }
        }

        [Fact]
        public void OnlyLiveChildrenLinkedAsBuyoutGoOnToTheirLines()
        {
            Server server = new Server();
            clsQuotation parent = new clsQuotation();
            foreach (var child in new[] {
                new { Comment = "Buyout", Type = ChildQuoteTypes.Child, Status = QuoteStatus.Cancelled },
                new { Comment = "buyout", Type = ChildQuoteTypes.Child, Status = QuoteStatus.Parked },
                new { Comment = "BUYOUT", Type = ChildQuoteTypes.Copy, Status = QuoteStatus.NotSpecified },
                new { Comment = "Warranty", Type = ChildQuoteTypes.Child, Status = QuoteStatus.NotSpecified } })
            {
                Guid id = Guid.NewGuid();
                server.Quotes[id] = new clsQuotation { QuotationID = id, ChildType = child.Type, Status = child.Status };
                parent.ChildQuotes.Add(new QuoteRelationShip { ChildID = id, Comment = child.Comment });
            }

            Assert.Empty(CustomRemoteDataAccess.GetAllBuyoutQuotes(parent, new clsApplicationObject { RemoteDataAccessSQL = server }));
            // The three buyouts were loaded with the live build's columns; the warranty link was not.
            Assert.Equal(new List<QuoteRowSchemaVersions> { QuoteRowSchemaVersions.clsLiveBuildVersion, QuoteRowSchemaVersions.clsLiveBuildVersion, QuoteRowSchemaVersions.clsLiveBuildVersion }, server.Loads);
        }
    }
}
