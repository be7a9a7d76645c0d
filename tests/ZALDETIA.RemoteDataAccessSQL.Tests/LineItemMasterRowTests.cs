using System;
using System.Data;
using System.Data.SqlClient;
using System.Reflection;
using TormeVex.Quotation;
using Xunit;

namespace ZALDETIA.RemoteDataAccessSQL.Tests
{
    /// <summary>A line item master as the server reads and writes its row and its unit drawing.</summary>
    public class LineItemMasterRowTests
    {
        /// <summary>
        /// LoadLineItemMasterV2's row names some fields as the LineItemMaster table does (LineNumber,
        /// MasterName, the hash check digits, CanceledTiny); the master gets them under its own names, and the
        /// drawing is looked up by its hash only when the row holds none.
        /// </summary>
        [Fact]
        public void MasterRowFillsTheFieldsTheTableNamesOtherwise()
        {
            DataTable table = new DataTable();
            table.Columns.Add("LineItemMasterID", typeof(Guid));
            table.Columns.Add("LineNumber", typeof(int));
            table.Columns.Add("MasterName", typeof(string));
            table.Columns.Add("UnitDrawingHashCode", typeof(string));
            table.Columns.Add("UnitDrawingHashCodeCheckDigit", typeof(int));
            table.Columns.Add("UnitDrawingComp", typeof(byte[]));
            table.Columns.Add("DealerVendorID", typeof(int));
            table.Columns.Add("CanceledTiny", typeof(byte));
            Guid id = Guid.NewGuid();
            table.Rows.Add(id, 7, "Kitchen bay", "H1", 4, DBNull.Value, 12, (byte)1);
            MethodInfo fill = typeof(RemoteDataAccessSQL).GetMethod("FillLineItemMasterObject", BindingFlags.NonPublic | BindingFlags.Instance);
            clsLineItemMaster master = new clsLineItemMaster();
            object[] args = { master, null, false };

            using (DataTableReader row = table.CreateDataReader())
            {
                row.Read();
                args[1] = row;
                fill.Invoke(new RemoteDataAccessSQL(), args);
            }

            Assert.Equal(id, master.LineItemMasterID);
            Assert.Equal(7, master.Number);
            Assert.Equal(7, master.OrigNumber);
            Assert.Equal("Kitchen bay", master.LineItemMasterName);
            Assert.Equal(4, master.UnitDrawingHashCheckDigit);
            Assert.Equal(12, master.DealerVendor.VendorID);
            Assert.Equal(1, master.CanceledValue);
            Assert.True((bool)args[2]);
        }

        /// <summary>
        /// A line saved with the drawing its row already names leaves the drawing store alone; a
        /// new drawing goes to the server (here one that is not open).
        /// </summary>
        [Fact]
        public void DrawingIsStoredOnlyWhenTheLineNamesAnotherOne()
        {
            byte[] primes = { 1, 2, 3 };
            using (SqlConnection closed = new SqlConnection("Data Source=127.0.0.1,1"))
            {
                RemoteDataAccessSQLStatic.EnsureUnitDrawingHashEntryExists("H1", 4, primes, closed, 30, "H1", 4);
                Assert.Throws<InvalidOperationException>(() => RemoteDataAccessSQLStatic.EnsureUnitDrawingHashEntryExists("H2", 5, primes, closed, 30, "H1", 4));
            }
        }
    }
}
