/*
 * Checks that when building the attribute store from a SQL table fails while reading the table,
 * the store is still left on disk with its schema version entry.
 */
using System;
using System.Data.SqlClient;
using System.IO;
using System.Text;
using RaptorDB;
using WeltaRiaEditor.Data;
using Xunit;

namespace WeltaRiaEditor.Tests
{
    public class RaptorAttributeTableTests
    {
        [Fact]
        public void AStoreWhoseAttributeTableCannotBeReadIsStillClosedWithItsSchemaVersion()
        {
            // A new folder under the temp path keeps this store apart from any other run.
            string sPath = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"), "AttributeDB");

            // No SQL Server here: the connection is never opened, so reading the table throws.
            using (SqlConnection oConnection = new SqlConnection("Data Source=localhost;Initial Catalog=PK"))
            {
                Assert.Throws<InvalidOperationException>(() => RaptorAttributeTableUtils.CreateRaptorDBFromAttributeTable(oConnection, sPath, true));
            }

            // Reopening the store at the same path shows what the failed build left behind.
            using (RaptorDBString32 oStore = new RaptorDBString32(sPath, false, true))
            {
                byte[] arrValue;
                Assert.True(oStore.Get("FENMERO_RAPTOR_ATTRIBUTE_SCHEMA_VERSION", out arrValue));
                Assert.Equal("SimpleDate", Encoding.UTF8.GetString(arrValue));
            }
        }
    }
}
