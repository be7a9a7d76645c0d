/*
 * Builds the Quotes2 command of a quote's save through the data access's private methods, called
 * by reflection, and checks its SQL text and parameter values. Quotes2Command follows the save's
 * order: it creates the command, adds @QuoteID first, fills the other parameters, then turns the
 * parameter list into UPDATE or INSERT text. One quote object is sent twice, first with its
 * optional fields unset and then with three of them set, so the NULL case and the value case are
 * compared on the same quote.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Reflection;
using TormeVex.Quotation;
using WeltaRia.WebCommon;
using Xunit;

namespace ZALDETIA.RemoteDataAccessSQL.Tests
{
    /// <summary>The Quotes2 command of a quote's save (SaveQuote), built as the save builds it on its open connection.</summary>
    public class QuoteHeaderCommandTests
    {
        /// <summary>
        /// Finds the one non-public instance method with this name and argument count whose first
        /// parameter is not by-ref, which skips a same-sized overload taking a ref first argument;
        /// Single throws when none or several match.
        /// </summary>
        private static object Call(RemoteDataAccessSQL server, string method, params object[] args)
        {
            return typeof(RemoteDataAccessSQL).GetMethods(BindingFlags.NonPublic | BindingFlags.Instance)
                .Single(m => m.Name == method && m.GetParameters().Length == args.Length && !m.GetParameters()[0].ParameterType.IsByRef).Invoke(server, args);
        }

        private static SqlCommand Quotes2Command(RemoteDataAccessSQL server, clsQuotation quote, DateTime lastModified, bool exists)
        {
            SqlCommand cmd = (SqlCommand)Call(server, "CreateCommand", null, null, CommandType.Text);
            // The @QuoteID parameter is kept: the update puts it in its WHERE clause, while the
            // insert lists [QuoteID] as its first column.
            SqlParameter idParam = cmd.Parameters.AddWithValue("@QuoteID", quote.QuotationID);
            Call(server, "FillQuotes2Parameters", cmd, quote, lastModified);
            // The exists flag chooses UPDATE for a stored row and INSERT for a new one.
            if (exists)
                Call(server, "SetUpdateCommandFromParameters", "Quotes2", cmd, idParam);
            else
                Call(server, "SetInsertCommandFromParameters", "Quotes2", cmd);
            return cmd;
        }

        /// <summary>
        /// A stored quote's row is updated by its ID and a new one inserted, one column per parameter;
        /// a quote's unset token, price lock dates and web customer go as NULL, set ones as their values.
        /// </summary>
        [Fact]
        public void Quotes2RowIsWrittenFromTheQuotesFieldsUnsetOnesAsNull()
        {
            RemoteDataAccessSQL server = new RemoteDataAccessSQL();
            DateTime lastModified = new DateTime(2026, 3, 4, 10, 30, 0);
            // Version1 comes back as 1 in the assertion further down, so the enum is written as
            // its integer value.
            clsQuotation quote = new clsQuotation { QuotationID = Guid.NewGuid(), HashCodeTypeVersion = QuoteHashCodeTypeVersion.Version1 };

            SqlCommand update = Quotes2Command(server, quote, lastModified, true);

            // Every parameter except @QuoteID becomes a SET pair, in the order
            // FillQuotes2Parameters added them.
            Assert.Equal("UPDATE [Quotes2] SET [HashCodeTypeVersion]=@HashCodeTypeVersion,[MyBuildTokenId]=@MyBuildTokenId,[QuoteLastModified]=@QuoteLastModified,"
                + "[PriceLockExpiration]=@PriceLockExpiration,[PriceLockReference]=@PriceLockReference,[WebCustomerID]=@WebCustomerID WHERE [QuoteID]=@QuoteID", update.CommandText);
            Assert.Equal(quote.QuotationID, update.Parameters["@QuoteID"].Value);
            Assert.Equal(1, update.Parameters["@HashCodeTypeVersion"].Value);
            Assert.Equal(lastModified, update.Parameters["@QuoteLastModified"].Value);
            foreach (string unset in new[] { "@MyBuildTokenId", "@PriceLockExpiration", "@PriceLockReference", "@WebCustomerID" })
                Assert.Equal(DBNull.Value, update.Parameters[unset].Value);

            // Three of the four optional fields are set here; PriceLockReference stays unset, so
            // it must still be NULL in the insert.
            quote.MyBuildTokenId = Guid.NewGuid();
            quote.PriceLockExpiration = new DateTime(2026, 6, 30);
            quote.WebCustomerID = 42;
            SqlCommand insert = Quotes2Command(server, quote, lastModified, false);

            Assert.Equal("INSERT INTO [Quotes2] ([QuoteID],[HashCodeTypeVersion],[MyBuildTokenId],[QuoteLastModified],[PriceLockExpiration],[PriceLockReference],[WebCustomerID]) "
                + "VALUES (@QuoteID,@HashCodeTypeVersion,@MyBuildTokenId,@QuoteLastModified,@PriceLockExpiration,@PriceLockReference,@WebCustomerID)", insert.CommandText);
            Assert.Equal(quote.MyBuildTokenId, insert.Parameters["@MyBuildTokenId"].Value);
            Assert.Equal(quote.PriceLockExpiration, insert.Parameters["@PriceLockExpiration"].Value);
            Assert.Equal(DBNull.Value, insert.Parameters["@PriceLockReference"].Value);
            Assert.Equal(42, insert.Parameters["@WebCustomerID"].Value);
        }
    }
}
