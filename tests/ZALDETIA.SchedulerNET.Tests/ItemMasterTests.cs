/*
 * Tests for the inventory counts list, the count window, the item journal, the
 * multiple-adjustment, lot, units and vendor forms, and the item editor. Each test fills a
 * RecordingDataAccess, or a small subclass that overrides single calls, with DataTables built by
 * Table from "Name:Type" specs. It then drives a form by clicking its buttons or by invoking
 * private handlers through reflection. Assertions read the text entries and stored procedure
 * parameters that the data access records, and the dialog text returned by MessageBoxCloser.
 * EditorData and Item are internal, so the set-up tests reuse them.
 */
using System;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using System.Collections.Generic;
using ZALDETIA.Controls.VirtualListView;
using ZALDETIA.InventoryManager;
using InventoryCountUI;
using ZALDETIA.ItemMasterControl;
using Xunit;

namespace ZALDETIA.SchedulerNET.Tests
{
    public class ItemMasterTests
    {
        /// <summary>
        /// Searches all descendants by name and casts the first match; it throws if nothing matches
        /// or the control has another type.
        /// </summary>
        private static T Find<T>(Control parent, string name) where T : Control
        {
            return (T)parent.Controls.Find(name, true)[0];
        }

        [Fact]
        public void TheInventoryCountsListShowsOnlyTheOpenCountsRunningToday()
        {
            // Three counts: one open and running today, one that ended two days ago, and one
            // running today but closed.
            RecordingDataAccess data = RecordingDataAccess.Configured("");
            data.InventoryCounts = new DataTable();
            // InventoryCountID is int and Name is string; the dates and flags follow in the column
            // order the rows below use.
            foreach (string column in new[] { "InventoryCountID", "Name" })
                data.InventoryCounts.Columns.Add(column, column == "Name" ? typeof(string) : typeof(int));
            data.InventoryCounts.Columns.Add("StartDate", typeof(DateTime));
            data.InventoryCounts.Columns.Add("EndDate", typeof(DateTime));
            foreach (string column in new[] { "Closed", "ExceedsTolerance", "HasUncountedParts" })
                data.InventoryCounts.Columns.Add(column, typeof(bool));
            DateTime today = DateTime.Today;
            data.InventoryCounts.Rows.Add(1, "Running", today.AddDays(-1), today.AddDays(1), false, false, false);
            data.InventoryCounts.Rows.Add(2, "Ended", today.AddDays(-9), today.AddDays(-2), false, false, false);
            data.InventoryCounts.Rows.Add(3, "Closed", today.AddDays(-1), today.AddDays(1), true, false, false);

            using (ctrlInventoryCounts control = new ctrlInventoryCounts())
            {
                control.Initialize(data, null);
                DataGridView grid = Find<DataGridView>(control, "dgvCount");
                // The grid is bound through a BindingSource, whose Count is the number of rows
                // left after the list's filter.
                BindingSource counts = (BindingSource)grid.DataSource;

                Assert.Equal(1, counts.Count);
                Assert.Equal("Running", ((DataRowView)counts[0])["Name"]);
            }
        }

        /// <summary>
        /// Each spec is "Name:Type" with Type resolved as "System." plus the name, so only System
        /// types such as Int32, String or Decimal work. Exactly one row is added from Values; with
        /// no values, Rows.Add adds one row of nulls, which is why callers clear an empty table
        /// afterwards. For example, "ID:Int32,Name:String", 1, "x" gives two columns and the row
        /// (1, "x").
        /// </summary>
        private static DataTable Table(string Columns, params object[] Values)
        {
            DataTable table = new DataTable();
            foreach (string column in Columns.Split(','))
                table.Columns.Add(column.Split(':')[0], Type.GetType("System." + column.Split(':')[1]));
            table.Rows.Add(Values);
            return table;
        }

        [Fact]
        public void TagsEnteredFromTheCountsListAreSavedAsThePartsCountInStockUnits()
        {
            RecordingDataAccess data = RecordingDataAccess.Configured("");
            data.InventoryCounts = Table("InventoryCountID:Int32,Name:String,StartDate:DateTime,EndDate:DateTime,Closed:Boolean,ExceedsTolerance:Boolean,HasUncountedParts:Boolean",
                1, "Running", DateTime.Today, DateTime.Today, false, false, false);
            // The part is shown in boxes of 12; the tags count 10 and 14 pieces.
            data.CountParts = Table("InventoryCountPartID:Int32,ItemMasterID:Int32,BranchID:Int32,PartCount:Decimal,UsesTags:Boolean,DisplayUnitOfMeasureID:Int32,OnHandQuantity:Double,"
                + "ActualTolerance:Decimal,MinTolerance:Decimal,MaxTolerance:Decimal,CountMinTolerance:Decimal,CountMaxTolerance:Decimal", 5, 7, 2, DBNull.Value, false, 12, 24.0, DBNull.Value, 0m, 0m, 0m, 0m);
            // Both tags belong to part 5 at branch 2 and have no display unit of their own.
            data.CountTags = Table("ID:Int32,BranchID:Int32,SubLocationID:Int32,InventoryCountPartID:Int32,Code:String,TagCount:Decimal,DisplayUnitOfMeasureID:Int32,TagNumber:String,TagNotes:String",
                7, 2, 0, 5, "HINGE", 10m, DBNull.Value, "T1", "");
            data.CountTags.Rows.Add(7, 2, 0, 5, "HINGE", 14m, DBNull.Value, "T2", "");
            // Unit 12 converts to 12 stock units.
            data.Units = Table("UnitID:Int32,ConversionFactor:Decimal", 12, 12m);

            using (Form form = new Form())
            using (ctrlInventoryCounts control = new ctrlInventoryCounts())
            {
                // The control sits on a form before Initialize, and the form is shown before the
                // handlers run.
                form.Controls.Add(control);
                control.Initialize(data, null);
                form.Show();
                // Selecting the first row makes count 1 the one the tags command works on.
                Find<DataGridView>(control, "dgvCount").Rows[0].Selected = true;
                // The private click handler is invoked by reflection. The callback presses the tag
                // dialog's own accept handler and returns whatever DialogResult that handler left
                // on the dialog.
                MessageBoxCloser.Answer(() => control.GetType().GetMethod("tsbtnInventoryTags_Click", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance)
                    .Invoke(control, new object[] { control, EventArgs.Empty }), dialog =>
                    {
                        dialog.GetType().GetMethod("butAccept_Click", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).Invoke(dialog, new object[] { dialog, EventArgs.Empty });
                        return dialog.DialogResult;
                    });
            }

            // The save order is the count, then its part, then one save for each tag.
            Assert.Equal(new[] { "SaveInventoryCount", "SaveInventoryCountPart", "SaveInventoryCountPartTag", "SaveInventoryCountPartTag" }, data.CountSaves.Select(c => c.Item1));
            Assert.Equal("Running", data.CountSaves[0].Item2["@Name"]);
            Dictionary<string, object> saved = data.CountSaves[1].Item2;
            Assert.Equal(1, saved["@InventoryCountID"]);
            Assert.Equal(2, saved["@BranchID"]);
            // 24 is the tags' 10 + 14, both counted without a display unit.
            Assert.Equal(24m, Convert.ToDecimal(saved["@PartCount"]));
            // The part's empty ActualTolerance is saved as 0.
            Assert.Equal(0m, Convert.ToDecimal(saved["@ActualTolerance"]));
            // The fourth save is the second tag, T2.
            Assert.Equal("T2", data.CountSaves[3].Item2["@TagNumber"]);
        }

        [Fact]
        public void ACountDeletedFromTheCountsListStaysOffItWhenTheFiltersChange()
        {
            RecordingDataAccess data = RecordingDataAccess.Configured("");
            data.InventoryCounts = Table("InventoryCountID:Int32,Name:String,StartDate:DateTime,EndDate:DateTime,Closed:Boolean,ExceedsTolerance:Boolean,HasUncountedParts:Boolean",
                1, "Running", DateTime.Today, DateTime.Today, false, false, false);
            // AcceptChanges marks the row Unchanged, so deleting it later leaves a Deleted row
            // instead of silently dropping a new one.
            data.InventoryCounts.AcceptChanges();

            using (Form form = new Form())
            using (ctrlInventoryCounts control = new ctrlInventoryCounts())
            {
                form.Controls.Add(control);
                control.Initialize(data, null);
                form.Show();
                DataGridView grid = Find<DataGridView>(control, "dgvCount");
                grid.Rows[0].Selected = true;
                // Yes answers the delete confirmation.
                MessageBoxCloser.Answer(() => control.GetType().GetMethod("tsbtnDelete_Click", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance)
                    .Invoke(control, new object[] { control, EventArgs.Empty }), dialog => DialogResult.Yes);
                ((ToolStripButton)control.GetType().GetField("tsbtnShowInactive", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).GetValue(control)).PerformClick();

                Assert.Contains(data.CountSaves, c => c.Item1 == "DeleteInventoryCount");
                Assert.Equal(0, grid.Rows.Count);
            }
        }

        private class CountWindowData : RecordingDataAccess
        {
            /// <summary>
            /// The count window needs a variance reason list; one reason (1, Damaged) is enough.
            /// </summary>
            public override DataTable GetInventoryCountVarianceReasons(bool ActiveOnly)
            {
                return Table("InventoryCountVarianceReasonID:Int32,Reason:String", 1, "Damaged");
            }
        }

        [Fact]
        public void APartRemovedInTheCountWindowIsDeletedByItsAccept()
        {
            CountWindowData data = new CountWindowData();
            // Initialize runs before the tables are assigned, using only the configuration from
            // Configured("").
            data.Initialize("", "", "", Guid.Empty, RecordingDataAccess.Configured("").SchedulerConfiguration, null, "");
            data.InventoryCounts = Table("InventoryCountID:Int32,Name:String,StartDate:DateTime,EndDate:DateTime,Closed:Boolean,ExceedsTolerance:Boolean,HasUncountedParts:Boolean",
                1, "Running", DateTime.Today, DateTime.Today, false, false, false);
            // Part 6 is item 8 at branch 2, counted 3 and shown in unit 12.
            data.CountParts = Table("InventoryCountPartID:Int32,ItemMasterID:Int32,BranchID:Int32,PartCount:Decimal,UsesTags:Boolean,DisplayUnitOfMeasureID:Int32,OnHandQuantity:Double,"
                + "ActualTolerance:Decimal,MinTolerance:Decimal,MaxTolerance:Decimal,CountMinTolerance:Decimal,CountMaxTolerance:Decimal", 6, 8, 2, 3m, false, 12, 3.0, DBNull.Value, 0m, 0m, 0m, 0m);
            // Accepted so that removing the part leaves a Deleted row for Accept to send.
            data.CountParts.AcceptChanges();
            data.CountTags = Table("ID:Int32,BranchID:Int32,SubLocationID:Int32,InventoryCountPartID:Int32,Code:String,TagCount:Decimal,DisplayUnitOfMeasureID:Int32,TagNumber:String,TagNotes:String");
            // Table always adds one row, so it is cleared to leave part 6 without tags.
            data.CountTags.Rows.Clear();
            data.Units = Table("UnitID:Int32,ConversionFactor:Decimal", 12, 12m);

            using (FormInventoryCount form = new FormInventoryCount())
            {
                form.Initialize(data, null, data.InventoryCounts.Rows[0]);
                form.Show();
                DataGridView parts = Find<DataGridView>(form, "dgvParts");
                // Clearing first leaves one selected cell, so only part 6 is marked for removal.
                parts.ClearSelection();
                parts.Rows[0].Cells[0].Selected = true;
                form.GetType().GetMethod("tsbRemove_Click", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).Invoke(form, new object[] { form, EventArgs.Empty });
                // Yes answers Accept's prompt.
                MessageBoxCloser.Answer(() => Find<Button>(form, "btnAccept").PerformClick(), dialog => DialogResult.Yes);
            }

            // Equals compares the boxed parameter value with 6 by value.
            Assert.Contains(data.CountSaves, c => c.Item1 == "DeleteInventoryCountPart" && Equals(c.Item2["@InventoryCountPartID"], 6));
        }

        private class SharedUnitData : CountWindowData
        {
            // Unit 12 is a box of 12 for item 8 and a box of 6 for item 9.
            public override DataTable GetUomInformationForItems(List<int> ItemMasterIDs)
            {
                // The same unit ID carries a different factor for each item, so the conversion
                // must be looked up per item and not by unit ID alone.
                DataTable units = Table("UnitID:Int32,ItemMasterID:Int32,UnitName:String,ConversionFactor:Decimal", 12, 8, "Box", 12m);
                units.Rows.Add(12, 9, "Box", 6m);
                return units;
            }
        }

        [Fact]
        public void EachPartsCountIsShownInItsOwnItemsUnit()
        {
            SharedUnitData data = new SharedUnitData();
            data.Initialize("", "", "", Guid.Empty, RecordingDataAccess.Configured("").SchedulerConfiguration, null, "");
            data.InventoryCounts = Table("InventoryCountID:Int32,Name:String,StartDate:DateTime,EndDate:DateTime,Closed:Boolean,ExceedsTolerance:Boolean,HasUncountedParts:Boolean",
                1, "Running", DateTime.Today, DateTime.Today, false, false, false);
            data.CountParts = Table("InventoryCountPartID:Int32,ItemMasterID:Int32,BranchID:Int32,PartCount:Decimal,UsesTags:Boolean,DisplayUnitOfMeasureID:Int32,OnHandQuantity:Double,"
                + "ActualTolerance:Decimal,MinTolerance:Decimal,MaxTolerance:Decimal,CountMinTolerance:Decimal,CountMaxTolerance:Decimal", 6, 8, 2, 24m, false, 12, 24.0, DBNull.Value, 0m, 0m, 0m, 0m);
            // The second part has the same 24 pieces and unit 12, but belongs to item 9.
            data.CountParts.Rows.Add(7, 9, 2, 24m, false, 12, 24.0, DBNull.Value, 0m, 0m, 0m, 0m);
            data.CountParts.AcceptChanges();
            data.CountTags = Table("ID:Int32,BranchID:Int32,SubLocationID:Int32,InventoryCountPartID:Int32,Code:String,TagCount:Decimal,DisplayUnitOfMeasureID:Int32,TagNumber:String,TagNotes:String");
            data.CountTags.Rows.Clear();

            using (FormInventoryCount form = new FormInventoryCount())
            {
                form.Initialize(data, null, data.InventoryCounts.Rows[0]);
                form.Show();
                // 24 pieces in stock are 2 boxes of item 8 and 4 boxes of item 9.
                Assert.Equal(new[] { 2m, 4m }, Find<DataGridView>(form, "dgvParts").Rows.Cast<DataGridViewRow>()
                    .Select(r => Convert.ToDecimal(((DataRowView)r.DataBoundItem)["PartCount"])));
            }
        }

        [Fact]
        public void ATaggedPartLeftWithoutTagsIsDeletedByTheCountsSave()
        {
            RecordingDataAccess data = RecordingDataAccess.Configured("");
            data.InventoryCounts = Table("InventoryCountID:Int32,Name:String,StartDate:DateTime,EndDate:DateTime,Closed:Boolean,ExceedsTolerance:Boolean,HasUncountedParts:Boolean",
                1, "Running", DateTime.Today, DateTime.Today, false, false, false);
            // Part 6 uses tags (UsesTags true) but gets none below.
            data.CountParts = Table("InventoryCountPartID:Int32,ItemMasterID:Int32,BranchID:Int32,PartCount:Decimal,UsesTags:Boolean,DisplayUnitOfMeasureID:Int32,OnHandQuantity:Double,"
                + "ActualTolerance:Decimal,MinTolerance:Decimal,MaxTolerance:Decimal,CountMinTolerance:Decimal,CountMaxTolerance:Decimal", 6, 8, 2, 3m, true, 12, 24.0, DBNull.Value, 0m, 0m, 0m, 0m);
            data.CountParts.AcceptChanges();
            data.CountTags = Table("ID:Int32,BranchID:Int32,SubLocationID:Int32,InventoryCountPartID:Int32,Code:String,TagCount:Decimal,DisplayUnitOfMeasureID:Int32,TagNumber:String,TagNotes:String");
            data.CountTags.Rows.Clear();
            data.Units = Table("UnitID:Int32,ConversionFactor:Decimal", 12, 12m);

            using (Form form = new Form())
            using (ctrlInventoryCounts control = new ctrlInventoryCounts())
            {
                form.Controls.Add(control);
                control.Initialize(data, null);
                form.Show();
                Find<DataGridView>(control, "dgvCount").Rows[0].Selected = true;
                MessageBoxCloser.Answer(() => control.GetType().GetMethod("tsbtnInventoryTags_Click", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance)
                    .Invoke(control, new object[] { control, EventArgs.Empty }), dialog =>
                    {
                        dialog.GetType().GetMethod("butAccept_Click", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).Invoke(dialog, new object[] { dialog, EventArgs.Empty });
                        return dialog.DialogResult;
                    });
            }

            // Only the count is saved and part 6 is deleted; no part or tag save is recorded.
            Assert.Equal(new[] { "SaveInventoryCount", "DeleteInventoryCountPart" }, data.CountSaves.Select(c => c.Item1));
            Assert.Equal(6, data.CountSaves[1].Item2["@InventoryCountPartID"]);
        }

        private static InventoryTransaction Transaction(InventoryTransactionDocType Type, string Reason, double OnHand, double Available)
        {
            // Every journal row is dated today at branch Main; only the reason text differs
            // between the rows.
            return new InventoryTransaction { DocumentType = Type, Reason = Reason, OnHandQuantity = OnHand, AvailableQuantity = Available, ChangedDate = DateTime.Today, Branch = "Main" };
        }

        [Fact]
        public void TheItemMastersJournalSplitsEachChangeIntoItsFieldAndBeforeAndAfterValues()
        {
            RecordingDataAccess data = RecordingDataAccess.Configured("");
            // Four reason shapes: a plain change, one prefixed with a location, one without
            // "changed from", and one with a from but no to.
            data.Journal.Add(Transaction(InventoryTransactionDocType.ItemMaster, "Description changed from Hinge to Brass hinge", 0, 0));
            data.Journal.Add(Transaction(InventoryTransactionDocType.ItemMaster, "Main: Reorder point changed from 5 to 10", 0, 0));
            data.Journal.Add(Transaction(InventoryTransactionDocType.ItemMaster, "Standard cost updated", 0, 0));
            data.Journal.Add(Transaction(InventoryTransactionDocType.ItemMaster, "Item 42: Ship to bin changed from A1", 0, 0));

            TransactionControl.TransactionControl control = null;
            // The control is built inside Run so a dialog raised while loading is captured; Run
            // returns that dialog's text, or null when none was shown.
            string error = MessageBoxCloser.Run(() => control = new TransactionControl.TransactionControl(data, data.SchedulerConfiguration, null, 42, 0, true));
            using (control)
            {
                Assert.Null(error);
                VirtualListView list = Find<VirtualListView>(control, "listTransactions");
                Dictionary<string, string[]> rows = new Dictionary<string, string[]>();
                for (int i = 0; i < 4; i++)
                {
                    ListViewItem row = list.Items[i];
                    // Rows are keyed by their reason text (sub-item 2), so the list's order does
                    // not matter. The values kept are field (3), before (5) and after (6).
                    rows[row.SubItems[2].Text] = new[] { row.SubItems[3].Text, row.SubItems[5].Text, row.SubItems[6].Text };
                }

                // The first write records the journal query: item 42 and the item-master document
                // type as a number.
                Assert.Equal("journal of item 42 types " + (int)InventoryTransactionDocType.ItemMaster, data.Writes[0]);
                Assert.Equal(new[] { "Description", "Hinge", "Brass hinge" }, rows["Description changed from Hinge to Brass hinge"]);
                // The "Main: " prefix is not part of the field name.
                Assert.Equal(new[] { "Reorder point", "5", "10" }, rows["Main: Reorder point changed from 5 to 10"]);
                // A reason without "changed from" still yields a field name, and the before and
                // after values stay empty.
                Assert.Equal(new[] { "Standard cost", "", "" }, rows["Standard cost updated"]);
                // With no "to" part, only the field name is checked.
                Assert.Equal("Ship to bin", rows["Item 42: Ship to bin changed from A1"][0]);
            }
        }

        [Fact]
        public void AMultipleAdjustmentPostsEachRowAtTheLocationTakingASubtractionOffAndAScrapReasonAsScrap()
        {
            RecordingDataAccess data = RecordingDataAccess.Configured("");
            // Reason 11 adjusts scrap and reason 12 does not; the expected writes mark only the
            // first as scrap.
            data.Reasons.Add(new VarianceType { VarianceTypeID = 11, VarianceName = "Damaged", AdjustScrap = true });
            data.Reasons.Add(new VarianceType { VarianceTypeID = 12, VarianceName = "Found" });
            // Both items have a location at branch 3, the branch the form is opened on.
            foreach (string code in new[] { "HINGE", "BOLT" })
            {
                InventoryItem item = new InventoryItem { Code = code };
                item.ItemLocations.Add(new ItemLocation { BranchID = 3 });
                data.Items[code] = item;
            }

            using (FormMultipleAdjustment form = new FormMultipleAdjustment(data, null, new ItemLocation { BranchID = 3, Branch = "Main" }, QuantityAdjustType.OnHandQuantity, null))
            {
                form.Show();
                DataTable rows = (DataTable)Find<DataGridView>(form, "dgvAdjustments").DataSource;
                // Row 0 is replaced whole. HINGE subtracts 4 for Damaged, and its ninth value, 7,
                // is the item ID that appears in the write.
                rows.Rows[0].ItemArray = new object[] { "HINGE", "Subtract", "Damaged", "4", DBNull.Value, "10", DBNull.Value, false, 7, DBNull.Value, DBNull.Value };
                rows.Rows.Add("BOLT", "Add", "Found", "2.5", DBNull.Value, "1", DBNull.Value, false, 8, DBNull.Value, DBNull.Value);
                Find<Button>(form, "btnAccept").PerformClick();

                // Subtract 4 becomes -4 and carries the scrap mark from reason 11; Add 2.5 stays
                // positive. Both rows are posted at branch 3.
                Assert.Equal(new[] { "adjust item 7 at 3 by -4 OnHandQuantity for Damaged (11) scrap", "adjust item 8 at 3 by 2.5 OnHandQuantity for Found (12)" }, data.Writes);
                Assert.Equal(DialogResult.OK, form.DialogResult);
            }
        }

        [Fact]
        public void AMultipleAdjustmentRefusesToTakeMoreThanTheLotHoldsCountedInStockUnits()
        {
            // The configuration turns on advanced lot control, which makes the lot check apply.
            RecordingDataAccess data = RecordingDataAccess.Configured("EnableAdvancedLotControl=\"true\"");
            data.Reasons.Add(new VarianceType { VarianceTypeID = 12, VarianceName = "Found" });
            InventoryItem item = new InventoryItem { Code = "HINGE" };
            item.ItemLocations.Add(new ItemLocation { BranchID = 3 });
            data.Items["HINGE"] = item;

            using (FormMultipleAdjustment form = new FormMultipleAdjustment(data, null, new ItemLocation { BranchID = 3, Branch = "Main" }, QuantityAdjustType.OnHandQuantity, null))
            {
                form.Show();
                // Unit 5 is a box of 12 for item 7; the private tables are filled after Show so
                // they hold these rows when Accept checks them.
                Field<DataTable>(form, "m_oUnitsOfMeasure").Rows.Add(5, "Box", 12.0, "7");
                // Lot 9 holds 30 stock units of item 7 at branch 3.
                Field<DataTable>(form, "m_oPurchaseLotLocations").Rows.Add(9, "3", "7", 30m, DateTime.Today, 30m, DBNull.Value, DBNull.Value);
                ((DataTable)Find<DataGridView>(form, "dgvAdjustments").DataSource).Rows[0].ItemArray =
                    new object[] { "HINGE", "Subtract", "Found", "3", 5, "30", 9, true, 7, DBNull.Value, DBNull.Value };

                // Subtracting 3 boxes from lot 9 takes 3 × 12 = 36 stock units from a lot of 30,
                // so Accept refuses and nothing is written.
                string refusal = MessageBoxCloser.Run(Find<Button>(form, "btnAccept").PerformClick);

                Assert.Contains("below 0", refusal);
                Assert.Empty(data.Writes);
            }
        }

        private static T Field<T>(object owner, string name)
        {
            // Reads a private instance field by name; it throws if the type has no such field.
            return (T)owner.GetType().GetField(name, System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).GetValue(owner);
        }

        [Fact]
        public void AJournalPageAlreadyLoadedIsReadFromTheCacheWithThePagesBeforeAndAfterIt()
        {
            DataSet cache = new DataSet();
            // 25 cached rows with TransactionIDs 1 to 25, read in pages of 10.
            DataTable rows = cache.Tables.Add("InventoryTransaction");
            rows.Columns.Add("TransactionID", typeof(int));
            for (int i = 1; i <= 25; i++)
                rows.Rows.Add(i);
            BaseDataAccess data = new BaseDataAccess();
            // Passed by ref as 3, so the pages asked for below count as already loaded and are
            // read from the cache.
            int loaded = 3;
            bool previous = false, next = false;

            // Page 2 holds IDs 11 to 20; pages exist before and after it, so both flags come back
            // true.
            List<ITransaction> page = data.GetAllJournalEntries(1, 0, new List<int> { -1 }, null, 10, ref loaded, 2, cache, ref previous, ref next, "", "", "", "", "", 0);
            Assert.Equal(11, page[0].TransactionID);
            Assert.Equal(10, page.Count);
            Assert.True(previous);
            Assert.True(next);

            // Page 3 holds only IDs 21 to 25, and nothing follows it.
            page = data.GetAllJournalEntries(1, 0, new List<int> { -1 }, null, 10, ref loaded, 3, cache, ref previous, ref next, "", "", "", "", "", 0);
            Assert.Equal(5, page.Count);
            Assert.False(next);
        }

        private class JournalQuery : BaseDataAccess
        {
            /// <summary>
            /// The arguments of the last query, held so the test can check them without a server.
            /// </summary>
            public object[] Parameters;

            protected override DataTable Query(string procedure, params object[] parameters)
            {
                // The arguments alternate name and value, as the test's loop reads them in pairs.
                Parameters = parameters;
                return new DataTable();
            }
        }

        private class VendorsOfAPart : BaseDataAccess
        {
            public override List<VendorPart> GetVendorsForPart(int ItemMasterID)
            {
                // One vendor (7) for whichever part is asked about.
                return new List<VendorPart> { new VendorPart { VendorID = 7, VendorName = "Acme Glass", ItemID = ItemMasterID } };
            }

            /// <summary>
            /// Saving the default vendor does nothing, so only the row reading can fail.
            /// </summary>
            public override void SaveItemLocationDefaultVendor(ItemLocation Location) { }

            // A row's values are read before the call asks for the server: none here.
            public override System.Data.SqlClient.SqlConnection GetFENMEROConn() { throw new InvalidOperationException("no server"); }
        }

        [Fact]
        public void TheVendorLeadTimesOfALocationAreSavedFromTheFormsTable()
        {
            using (FormEditLocationVendors form = new FormEditLocationVendors(new InventoryItem { ItemID = 3 }, new ItemLocation { BranchID = 2 }, new VendorsOfAPart(), null, null))
            {
                // Each row is read by the form's own columns (it read a VendorPartID the table has not).
                Assert.Throws<InvalidOperationException>(() => form.Save());
            }
        }

        [Fact]
        public void AChangedUnitOfMeasureIsSavedFromTheFormsTable()
        {
            // The item's units as the units form's own query reads them.
            DataTable units = new DataTable("UnitsOfMeasure");
            // The table has unit, item, name, a double conversion factor and five flags, holding
            // one unit (1, Each) of item 3.
            units.Columns.Add("UnitID", typeof(int));
            units.Columns.Add("ItemMasterID", typeof(int));
            units.Columns.Add("UnitName", typeof(string));
            units.Columns.Add("ConversionFactor", typeof(double));
            foreach (string flag in new[] { "IsStockUoM", "DefaultPurchaseUoM", "IsResellUoM", "Status", "IsCutLengthUoM" })
                units.Columns.Add(flag, typeof(bool));
            units.Rows.Add(1, 3, "Each", 1.0, true, true, false, true, false);
            // Accepted so that the later rename is a Modified row.
            units.AcceptChanges();
            using (FormUnitsOfMeasure form = new FormUnitsOfMeasure())
            {
                System.Reflection.BindingFlags field = System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance;
                // The private units table is set before Initialize, so the form already holds it
                // when its own read fails.
                typeof(FormUnitsOfMeasure).GetField("m_oDataTable", field).SetValue(form, units);
                // Its own read needs the server: the error is shown and the units it holds are listed.
                MessageBoxCloser.Answer(() => form.Initialize(RecordingDataAccess.Configured(""), 3, false, false, null), f => DialogResult.OK);
                form.Show();
                // Renaming marks the row Modified.
                units.Rows[0]["UnitName"] = "Piece";
                // The changed unit is sent by the form's own columns (it read a Name the table has not).
                Assert.Throws<InvalidOperationException>(() => ((Button)form.Controls.Find("btnSave", true)[0]).PerformClick());
            }
        }

        [Fact]
        public void AJournalOfTheLastMonthAsksTheServerWithoutDates()
        {
            JournalQuery data = new JournalQuery();
            // As the journal fills its filter for every range but the custom one.
            System.Collections.Hashtable filter = new System.Collections.Hashtable { { "FilterType", 1 }, { "StartDate", DateTime.MinValue }, { "EndDate", DateTime.MinValue } };
            int loaded = 0;
            bool previous = false, next = false;

            data.GetAllJournalEntries(1, 0, new List<int> { -1 }, filter, 10, ref loaded, 1, new DataSet(), ref previous, ref next, "", "", "", "", "", 0);

            // Each value as the command takes it: SQL Server holds no date before 1753.
            for (int i = 0; i < data.Parameters.Length; i += 2)
                Assert.NotNull(new System.Data.SqlClient.SqlParameter((string)data.Parameters[i], data.Parameters[i + 1] ?? DBNull.Value).SqlValue);
        }

        [Fact]
        public void TheVendorSearchListsTheVendorsFoundAndHandsBackTheChosenOnesIDs()
        {
            RecordingDataAccess data = RecordingDataAccess.Configured("");
            // Two vendors, the second with empty number, city, state and terms.
            data.Vendors.Add(new VendorSearchView { ID = 5, VendorNumber = "V-5", Name = "Acme Glass", ContactName = "", City = "Dayton", State = "OH", VendorTermCode = "NET30" });
            data.Vendors.Add(new VendorSearchView { ID = 9, VendorNumber = "", Name = "Acme Hardware", ContactName = "Lee", City = "", State = "", VendorTermCode = "" });

            using (FormVendorSearch form = new FormVendorSearch(null, data))
            {
                form.Show();
                // The search name is the word both vendor names start with.
                Find<TextBox>(form, "textName").Text = "Acme";
                Find<Button>(form, "butSearch").PerformClick();
                ListView list = Find<ListView>(form, "listSearch");
                // The second vendor (ID 9) is the one chosen.
                list.Items[1].Selected = true;
                Find<Button>(form, "butOpen").PerformClick();

                // The first write records the search by name.
                Assert.Equal("vendors named Acme", data.Writes[0]);
                // The row's columns are vendor number, name, contact, city, state and term code,
                // with an empty contact shown as "".
                Assert.Equal(new[] { "V-5", "Acme Glass", "", "Dayton", "OH", "NET30" }, list.Items[0].SubItems.Cast<ListViewItem.ListViewSubItem>().Select(item => item.Text));
                // Only the chosen row's vendor ID comes back, and the form closes with OK.
                Assert.Equal(new List<int> { 9 }, form.SelectedItemIDs);
                Assert.Equal(DialogResult.OK, form.DialogResult);
            }
        }

        /// <summary>The scheduler database for the purchased lots form: the item's lots and one purchase order, with what the form saves.</summary>
        private class LotData : RecordingDataAccess
        {
            /// <summary>
            /// The lots the form reads; Lots fills its PurchaseLots table.
            /// </summary>
            public DataSet Lots = new DataSet();
            /// <summary>
            /// The purchase order every order load returns, so the test can inspect its lines after
            /// the save.
            /// </summary>
            public TormeVex.Purchasing.PurchaseOrder Order;

            public override DataSet GetPurchaseLotsByItem(int ItemMasterID) { return Lots; }
            /// <summary>
            /// The entry counts the rows changed since the table was last accepted: one edited lot
            /// gives "lots 1".
            /// </summary>
            public override void SavePurchaseLots(DataSet PurchaseLots) { Writes.Add("lots " + PurchaseLots.Tables["PurchaseLots"].GetChanges().Rows.Count); }
            public override object UpdatePurchaseLotAverageCost(int ItemID, bool IncludeUnreceived) { Writes.Add("average cost of " + ItemID); return 0.0; }
            public override TormeVex.Purchasing.PurchaseOrder LoadPurchaseOrder(int PurchaseOrderID, bool LoadLines) { return Order; }
            /// <summary>
            /// The entry records the order's status as the form sets it before saving.
            /// </summary>
            public override void SavePurchaseOrder(TormeVex.Purchasing.PurchaseOrder PurchaseOrder, bool InternalRequisition) { Writes.Add("order " + PurchaseOrder.Status); }
        }

        private static LotData Lots(params object[][] Rows)
        {
            LotData data = new LotData();
            // The user has a new ID and nothing else.
            data.Initialize("", "", "", Guid.Empty, RecordingDataAccess.Configured("").SchedulerConfiguration, new ZALDETIA.User.clsUser { UserID = Guid.NewGuid() }, "");
            DataTable lots = data.Lots.Tables.Add("PurchaseLots");
            // ID, order and status are ints and the quantities decimal; every other column takes
            // any object.
            foreach (string column in new[] { "ID", "PurchaseOrderID", "Status" })
                lots.Columns.Add(column, typeof(int));
            foreach (string column in new[] { "ReceivedQty", "StockQuantity", "StockQuantityUsed" })
                lots.Columns.Add(column, typeof(decimal));
            foreach (string column in new[] { "BranchID", "BranchName", "PurchaseOrderNumber", "InternalRequisitionNumber", "VendorInvoiceNumber", "DateTimeReceived", "LastModifiedUsername",
                "ReceivedCost", "ReceivedServiceCost", "LandedCost", "TotalReceivedCost", "StockQuantityAvailable", "FirstInUsed", "LastInUsed", "LastModifiedUserID" })
                lots.Columns.Add(column, typeof(object));
            // Each row fills columns in the order they were added, so short rows leave the rest
            // null.
            foreach (object[] row in Rows)
                lots.Rows.Add(row);
            // Accepted so that only the form's edits show up as changes.
            lots.AcceptChanges();
            return data;
        }

        [Fact]
        public void AReceivedQuantityEditedOnTheEarliestLotIsSavedWithTheItemsAverageCostAndItsOrdersReceivedPartInTheOrdersUnits()
        {
            // Both lots are from order 40: lot 9 received 36 and lot 5 received 12.
            LotData data = Lots(new object[] { 9, 40, 0, 36m }, new object[] { 5, 40, 0, 12m });
            // The order line for item 7 is 5 units of 12, with 1 already received.
            TormeVex.Purchasing.PurchasedPartsGroup line = new TormeVex.Purchasing.PurchasedPartsGroup { ItemMasterID = 7, ConversionFactor = 12, Quantity = 5, PreviousQuantityReceived = 1 };
            line.PurchasedParts.Add(new TormeVex.Purchasing.PurchasedPart());
            data.Order = new TormeVex.Purchasing.PurchaseOrder();
            data.Order.PurchasedPartsGroups.Add(line);

            using (FormPurchaseLotsEdit form = new FormPurchaseLotsEdit())
            {
                form.Initialize(data, new InventoryItem { ItemID = 7 });
                DataGridView grid = Find<DataGridView>(form, "dgvLots");
                int received = grid.Columns["ReceivedQty"].Index;
                // Editing received quantity on the first row (lot 9) is cancelled, while the
                // second row (lot 5) may be edited.
                System.ComponentModel.CancelEventArgs later = new DataGridViewCellCancelEventArgs(received, 0);
                Call(form, "dgvLots_CellBeginEdit", later);
                Assert.True(later.Cancel);
                Call(form, "dgvLots_CellBeginEdit", new DataGridViewCellCancelEventArgs(received, 1));
                // Lot 5 goes from 12 to 36 received.
                grid[received, 1].Value = 36m;
                Call(form, "dgvLots_CellEndEdit", new DataGridViewCellEventArgs(received, 1));
                Call(form, "btnAccept_Click", EventArgs.Empty);

                // One lot row saved, item 7's average cost updated, and the order saved as partly
                // received.
                Assert.Equal(new[] { "lots 1", "average cost of 7", "order PARTIAL" }, data.Writes);
                // 2 matches the edit's rise of 24 stock units over the line's factor of 12.
                Assert.Equal(2, line.PurchasedParts[0].QuantityReceived);
                Assert.Equal(DialogResult.OK, form.DialogResult);
            }
        }

        [Fact]
        public void ALotControlledItemsLotsAreNotSavedWhileTheirStockAtTheLocationsDiffersFromTheQuantityReceived()
        {
            // Both rows are lot 5 received 10, stocked as 6 at branch 1 and 3 at branch 2. Their
            // sum of 9 differs from 10, so Accept refuses.
            LotData data = Lots(new object[] { 5, 40, 0, 10m, 6m, DBNull.Value, "1", "Main" }, new object[] { 5, 40, 0, 10m, 3m, DBNull.Value, "2", "Yard" });
            // FIFO depletion makes the item lot-controlled.
            InventoryItem item = new InventoryItem { ItemID = 7, LotStockDepletionType = LotStockDepletionType.FIFO };

            using (FormPurchaseLotsEdit form = new FormPurchaseLotsEdit())
            {
                form.Initialize(data, item);
                form.Show();
                string refusal = MessageBoxCloser.Run(Find<Button>(form, "btnAccept").PerformClick);

                Assert.Contains("must equal the sum of the Stock Qty", refusal);
                Assert.Empty(data.Writes);
            }
        }

        internal class EditorData : RecordingDataAccess
        {
            /// <summary>
            /// Answers the code-exists check.
            /// </summary>
            public bool CodeExists;
            /// <summary>
            /// Makes saving the labor costing throw, as a failed server call would.
            /// </summary>
            public bool NoServer;

            /// <summary>
            /// Saved costing is reported by its labor cost, giving "labor costing of 8: 1" for this
            /// item.
            /// </summary>
            public override clsLaborCosting GetLaborCosting(int ItemMasterID) { return new clsLaborCosting { MaterialCost = 2, LaborCost = 1 }; }
            public override BranchList GetAllLocation(bool ParentBranch, LocationType Type) { return new BranchList(); }
            public override List<string> GetCategories() { return new List<string>(); }
            public override List<InventoryItemType> GetItemTypesToList() { return new List<InventoryItemType> { new InventoryItemType { ID = 1, Name = "Glass" } }; }
            public override List<string> GetAvailablePlanners() { return new List<string>(); }
            public override DataSet GetAllBrands(bool ActiveOnly) { return new DataSet(); }
            public override DataTable GetDiscounts() { return new DataTable(); }
            /// <summary>
            /// Whatever code is checked, the same answer comes back.
            /// </summary>
            public override bool IsPartCodeExist(string Code) { return CodeExists; }
            public override bool ItemHasAnyPurchaseLots(int ItemMasterID) { return false; }
            public override InventoryItem GetInventoryItem(int ItemMasterID) { return null; }
            public override void SaveLaborCosting(clsLaborCosting LaborCosting, int ItemMasterID)
            {
                if (NoServer) throw new InvalidOperationException("no server");
                Writes.Add("labor costing of " + ItemMasterID + ": " + LaborCosting.LaborCost);
            }
            /// <summary>
            /// The reasons are joined with "; ", so an empty list gives "reasons of 8: ".
            /// </summary>
            public override void SaveInventoryTransactionReason(int ItemMasterID, List<string> Reasons) { Writes.Add("reasons of " + ItemMasterID + ": " + string.Join("; ", Reasons)); }
        }

        private static EditorData Editing()
        {
            EditorData data = new EditorData();
            // The user has a new ID, and the configuration comes from Configured("").
            data.Initialize("", "", "", Guid.Empty, RecordingDataAccess.Configured("").SchedulerConfiguration, new ZALDETIA.User.clsUser { UserID = Guid.NewGuid() }, "");
            return data;
        }

        /// <summary>An item copied from item 4 (so the editor skips the units form's server read), in group 1, at the locations given.</summary>
        internal static InventoryItem Item(bool Manufactured, params ItemLocation[] Locations)
        {
            InventoryItem item = new InventoryItem { ItemID = 8, SourceItemMasterID = 4, Code = "GL-100", GroupID = 1, Manufactured = Manufactured, CostMethod = CostMethods.Standard };
            // Locations keep the order given, and none are added when no location is passed.
            item.ItemLocations.AddRange(Locations);
            return item;
        }

        /// <summary>The editor on a form, as the item master set-up hosts it, initialized on the item.</summary>
        private static Form Editor(EditorData Data, InventoryItem Item, out AddEditItemMaster Editor)
        {
            // The caller disposes the host, which also disposes the editor added to it.
            Form host = new Form();
            Editor = new AddEditItemMaster(null, Data.SchedulerConfiguration);
            host.Controls.Add(Editor);
            // The group list holds group 1, the item's group; the editor is initialized before the
            // form is shown.
            Editor.Initialize(true, Item, new List<InventoryItemGroup> { new InventoryItemGroup { GroupID = 1, Name = "Glass" } }, Data);
            host.Show();
            return host;
        }

        [Fact]
        public void SavingTheEditedItemHandsTheOriginalAndTheEditedItemWithItsCostingAndReasons()
        {
            EditorData data = Editing();
            InventoryItem item = Item(false, new ItemLocation { ItemMasterID = 8, BranchID = 2, Branch = "Main", BranchDisplay = "Main", DefaultLocation = true });
            AddEditItemMaster editor;
            using (Editor(data, item, out editor))
            {
                List<InventoryItem> saved = new List<InventoryItem>();
                // The handler receives the original and the modified item in that order.
                editor.SaveControl += (sender, original, modified) => { saved.Add(original); saved.Add(modified); };
                // The trailing space checks that the saved code is trimmed.
                Find<TextBox>(editor, "txtProductCode").Text = "GL-200 ";

                Assert.True(editor.Save(true));
                // The original handed on is the very instance passed in.
                Assert.Same(item, saved[0]);
                Assert.Equal("GL-200", saved[1].Code);
                // Costing and reasons are written for item 8 as well as the item handed on.
                Assert.Equal(new[] { "labor costing of 8: 1", "reasons of 8: " }, data.Writes);
            }
        }

        [Fact]
        public void ASaveTheServerFailsIsShownInTheErrorDialogAndReportedAsNotSaved()
        {
            EditorData data = Editing();
            data.NoServer = true;
            AddEditItemMaster editor;
            using (Editor(data, Item(false, new ItemLocation { ItemMasterID = 8, BranchID = 2, Branch = "Main", BranchDisplay = "Main", DefaultLocation = true }), out editor))
            {
                bool saved = true;
                editor.SaveControl += (sender, original, modified) => data.Writes.Add("handed on");
                // Answer collects every dialog; the error dialog is closed with OK.
                List<string> dialogs = MessageBoxCloser.Answer(() => saved = editor.Save(true), dialog => DialogResult.OK);

                Assert.False(saved);
                Assert.Single(dialogs);
                // "handed on" is never recorded, so SaveControl does not fire when the costing
                // save fails.
                Assert.Empty(data.Writes);
            }
        }

        [Fact]
        public void TheEditorRefusesAnItemWithoutADefaultLocationOrWithACodeAlreadyTaken()
        {
            EditorData data = Editing();
            AddEditItemMaster editor;
            // The only location is not marked default.
            using (Editor(data, Item(false, new ItemLocation { ItemMasterID = 8, BranchID = 2, Branch = "Main", BranchDisplay = "Main" }), out editor))
            {
                // Run captures the refusal text while Save is asserted to return false.
                string refusal = MessageBoxCloser.Run(() => Assert.False(editor.Save(true)));
                Assert.Equal("Please set a default location to continue.", refusal);
            }
            data.CodeExists = true;
            using (Editor(data, Item(false, new ItemLocation { ItemMasterID = 8, BranchID = 2, Branch = "Main", BranchDisplay = "Main", DefaultLocation = true }), out editor))
            {
                TextBox code = Find<TextBox>(editor, "txtProductCode");
                code.Text = "GL-300";
                Assert.False(editor.Save(true));
                // The duplicate code is reported through the editor's private error provider on
                // the code box, not in a dialog.
                Assert.Equal("Product Code is already exists.", ((ErrorProvider)typeof(AddEditItemMaster).GetField("errorProvider1", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).GetValue(editor)).GetError(code));
                Assert.Empty(data.Writes);
            }
        }

        [Fact]
        public void AMultilevelBomCostIsOfferedOnlyForAManufacturedItem()
        {
            AddEditItemMaster editor;
            // Each pass builds a fresh editor and data.
            foreach (bool manufactured in new[] { false, true })
            {
                using (Editor(Editing(), Item(manufactured), out editor))
                {
                    ComboBox methods = Find<ComboBox>(editor, "cbxCostMethods");
                    // MultilevelBOM is listed only for a manufactured item, while Standard is
                    // selected in both cases.
                    Assert.Equal(manufactured, methods.Items.Contains(CostMethods.MultilevelBOM));
                    Assert.Equal(CostMethods.Standard, methods.SelectedItem);
                }
            }
        }

        [Fact]
        public void TheLocationTabsAreInNameOrderIgnoringAStarAndAnEmptyOneIsHiddenUnlessItIsTheDefault()
        {
            EditorData data = Editing();
            // South has stock, North is the default but empty, Main has only scrap, and Yard is
            // empty.
            InventoryItem item = Item(false,
                new ItemLocation { ItemMasterID = 8, BranchID = 1, Branch = "South", BranchDisplay = "South", QuantityOnHand = 3 },
                new ItemLocation { ItemMasterID = 8, BranchID = 2, Branch = "North", BranchDisplay = "*North", DefaultLocation = true },
                new ItemLocation { ItemMasterID = 8, BranchID = 3, Branch = "Main", BranchDisplay = "Main", ScrapQuantity = 2 },
                new ItemLocation { ItemMasterID = 8, BranchID = 4, Branch = "Yard", BranchDisplay = "Yard" });
            // Edited in place, not copied: a copy drops the quantities.
            item.SourceItemMasterID = 0;
            AddEditItemMaster editor;
            using (Editor(data, item, out editor))
            {
                TabControl tabs = Find<TabControl>(editor, "tcItemLocations");
                ToolStripButton hide = (ToolStripButton)typeof(AddEditItemMaster).GetField("tsbHideEmptyLocations", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).GetValue(editor);
                // Hiding drops Yard, the only empty location that is not the default. The rest
                // sort by name with North's star ignored: Main, North, South.
                hide.Checked = true;
                Assert.Equal(new[] { "Main", "*North", "South" }, tabs.TabPages.Cast<TabPage>().Select(tab => tab.Text));
                // Total scrap is Main's 2.
                Assert.Equal("2", Find<TextBox>(editor, "txtTotalScrap").Text);
                hide.Checked = false;
                // Unhiding brings all four locations back.
                Assert.Equal(4, tabs.TabPages.Count);
            }
        }

        private static void Call(Form form, string handler, EventArgs e)
        {
            // Invokes a private handler by name with a null sender and the given event arguments;
            // it throws if the form has no such method.
            form.GetType().GetMethod(handler, System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).Invoke(form, new object[] { null, e });
        }
    }
}
