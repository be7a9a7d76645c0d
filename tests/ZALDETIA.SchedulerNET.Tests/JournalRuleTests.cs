/*
 * Builds TransactionControl journals for item 42 over RecordingDataAccess. The first test checks
 * that a control opened without a type filter requests every type and says so in the status strip.
 * The second test seeds two transactions and checks row order, document type names, the quantity
 * check column and sorting by value.
 */
using System;
using System.Reflection;
using System.Windows.Forms;
using ZALDETIA.Controls.VirtualListView;
using ZALDETIA.InventoryManager;
using Xunit;

namespace ZALDETIA.SchedulerNET.Tests
{
    public class JournalRuleTests
    {
        [Fact]
        public void TheJournalOfAllTypesLoadsAndNamesItsFilterAll()
        {
            RecordingDataAccess data = RecordingDataAccess.Configured("");
            TransactionControl.TransactionControl control = null;
            // MessageBoxCloser.Run returns the text of a message box shown while the constructor
            // runs, so a null result means loading raised none.
            string error = MessageBoxCloser.Run(() => control = new TransactionControl.TransactionControl(data, data.SchedulerConfiguration, null, 42, 0, false));
            using (control)
            {
                StatusStrip status = (StatusStrip)control.Controls.Find("statStrip", true)[0];
                Assert.Null(error);
                // The type filter -1 in the recorded request is the case the status strip names
                // All.
                Assert.Equal("journal of item 42 types -1", data.Writes[0]);
                Assert.StartsWith("Doc type shown: All |", status.Items["statFilter"].Text);
            }
        }

        [Fact]
        public void TheJournalListsTheNewestFirstFlagsQuantitiesThatDoNotAddUpAndSortsAColumnByValue()
        {
            RecordingDataAccess data = RecordingDataAccess.Configured("");
            // On hand 10 equals available 5 plus committed 3 plus WIP 2, so this older row's check
            // column stays blank.
            data.Journal.Add(new InventoryTransaction { TransactionID = 1, DocumentType = InventoryTransactionDocType.TransferIn, ChangedDate = DateTime.Today.AddDays(-2), OnHandQuantity = 10, AvailableQuantity = 5, CommittedQuantity = 3, WIPQuantity = 2 });
            // On hand 9 against 9 plus 1 is off by one, so this row shows Invalid; being a day
            // newer, it is listed first.
            data.Journal.Add(new InventoryTransaction { TransactionID = 2, DocumentType = InventoryTransactionDocType.PO, ChangedDate = DateTime.Today.AddDays(-1), OnHandQuantity = 9, AvailableQuantity = 9, CommittedQuantity = 1 });

            using (TransactionControl.TransactionControl control = new TransactionControl.TransactionControl(data, data.SchedulerConfiguration, null, 42, 0, false))
            {
                VirtualListView list = (VirtualListView)control.Controls.Find("listTransactions", true)[0];
                Func<int, int, string> cell = (row, column) => list.Items[row].SubItems[column].Text;
                // The quantity check is the last subitem, whatever the number of columns.
                Func<int, string> checksum = row => list.Items[row].SubItems[list.Items[row].SubItems.Count - 1].Text;

                Assert.Equal(new[] { "PO", "9", "Invalid" }, new[] { cell(0, 1), cell(0, 5), checksum(0) });
                Assert.Equal(new[] { "InventoryTransfer (IN)", "10", "" }, new[] { cell(1, 1), cell(1, 5), checksum(1) });

                // ColumnClick is raised through the protected OnColumnClick, as a header click
                // would raise it. Column 5 holds the on-hand quantity. As text "10" would sort
                // before "9", so 9 then 10 shows a numeric sort.
                typeof(ListView).GetMethod("OnColumnClick", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(list, new object[] { new ColumnClickEventArgs(5) });
                Assert.Equal(new[] { "9", "10" }, new[] { cell(0, 5), cell(1, 5) });
            }
        }
    }
}
