using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using PrineDex;
using Xunit;

namespace GarbeLia.Tests
{
    /// <summary>
    /// The discount import works on the caller's connection; an empty import sends no statement.
    /// The connection here is never opened, so any command sent would throw.
    /// </summary>
    public class DiscountImportTests
    {
        [Fact]
        public void EmptyImport_SendsNoStatement()
        {
            using (var conn = new SqlConnection())
            {
                CustomRemoteDataAccess.DeleteClientDiscountEffectiveDatesForImport(Guid.NewGuid(), new List<ImportDiscount>(), conn);
                Assert.Empty(CustomRemoteDataAccess.GetImportDiscounts(new List<ClientIDAndDiscountIDPair>(), conn));
                Assert.Empty(CustomRemoteDataAccess.GetDiscounts2Clients(new List<ClientIDAndDiscountIDPair>(), conn));
            }
        }
    }
}
