/*
 * Drives the vendor discount template form and the landed cost filter form against recording data
 * access tables, asserting what a save writes and which message it shows. Each template test
 * builds the same thirteen-column table from "Name:Type" pairs and hands it to the form through
 * Initialize. It then edits rows or calls the form's private handlers by reflection before
 * clicking the save button. Save clicks run inside MessageBoxCloser.Run, whose result is compared
 * with the expected message text, or with null where no message is expected. StoredTemplates is
 * used when saved rows must come back on the next read with new IDs.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using Xunit;
using TormeVex.Purchasing;

namespace ZALDETIA.SchedulerNET.Tests
{
    public class PurchasingTemplateTests
    {
        [Fact]
        public void AStoredTemplateIsCheckedWhenEditedAndSavedWithoutChecksWhenDeleted()
        {
            // An empty settings string gives a data access with a bare configuration; its
            // DiscountTemplates field is replaced straight after.
            RecordingDataAccess data = RecordingDataAccess.Configured("");
            data.DiscountTemplates = new DataTable();
            // Each entry is split at the colon and its type half is resolved as System.Int32,
            // System.String and so on, so every entry must name a type in the System namespace.
            foreach (string column in new[] { "VendorDiscountTemplateID:Int32", "Name:String", "Description:String", "DiscountType:Byte", "Amount:Decimal", "RateType:Byte",
                "PartInstructionForRateType:String", "DiscountOrder:Int32", "EffectiveDate:DateTime", "ExpirationDate:DateTime", "AlwaysApply:Boolean", "CalculateAcrossShipment:Boolean", "IsDeleted:Boolean" })
                data.DiscountTemplates.Columns.Add(column.Split(':')[0], Type.GetType("System." + column.Split(':')[1]));
            // Template 1 is a complete Auto template with amount 2; each null passed to Rows.Add
            // is stored as DBNull.
            data.DiscountTemplates.Rows.Add(1, "Volume", "Volume discount", (byte)VendorDiscountType.Auto, 2m, (byte)VendorDiscountRateType.Auto, null, 1, null, null, false, false, false);
            // Stored without the amount an Auto template needs.
            data.DiscountTemplates.Rows.Add(2, "Old", "Old discount", (byte)VendorDiscountType.Auto, null, (byte)VendorDiscountRateType.Auto, null, 2, null, null, false, false, false);
            // Accepting the changes leaves both rows Unchanged, so the recording
            // SaveVendorDiscountTemplates writes only rows the test alters later.
            data.DiscountTemplates.AcceptChanges();

            using (FormVendorDiscountTemplates form = new FormVendorDiscountTemplates())
            {
                form.Initialize(data, null);
                form.Show();
                Button save = (Button)form.Controls.Find("btnSave", true)[0];

                // GetVendorDiscountTemplates hands out this same table. Deleting the incomplete
                // Old template is expected to save with no message, even with its amount missing,
                // and to write just its deleted line.
                data.DiscountTemplates.Rows[1]["IsDeleted"] = true;
                Assert.Null(MessageBoxCloser.Run(save.PerformClick));
                Assert.Equal(new[] { "template Old deleted" }, data.Writes);

                data.Writes.Clear();
                // After the writes are cleared, an empty name on the live Volume template must
                // stop the save with the name message before anything is written.
                data.DiscountTemplates.Rows[0]["Name"] = "";
                Assert.Equal("Please enter a name for each template.", MessageBoxCloser.Run(save.PerformClick));
                Assert.Empty(data.Writes);
            }
        }

        [Fact]
        public void ANewTemplateDeletedBeforeTheSaveIsNotSaved()
        {
            RecordingDataAccess data = RecordingDataAccess.Configured("");
            data.DiscountTemplates = new DataTable();
            foreach (string column in new[] { "VendorDiscountTemplateID:Int32", "Name:String", "Description:String", "DiscountType:Byte", "Amount:Decimal", "RateType:Byte",
                "PartInstructionForRateType:String", "DiscountOrder:Int32", "EffectiveDate:DateTime", "ExpirationDate:DateTime", "AlwaysApply:Boolean", "CalculateAcrossShipment:Boolean", "IsDeleted:Boolean" })
                data.DiscountTemplates.Columns.Add(column.Split(':')[0], Type.GetType("System." + column.Split(':')[1]));

            // With no stored rows, the only grid row is the one the add handler creates.
            using (FormVendorDiscountTemplates form = new FormVendorDiscountTemplates())
            {
                form.Initialize(data, null);
                form.Show();
                DataGridView grid = (DataGridView)form.Controls.Find("dgvTemplates", true)[0];
                // The add and delete toolbar handlers are private, so they are looked up by name
                // and invoked with the form as sender.
                System.Reflection.BindingFlags flags = System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance;
                form.GetType().GetMethod("tsbAdd_Click", flags).Invoke(form, new object[] { form, EventArgs.Empty });
                // The new row's Name cell is made current before the delete handler runs, so the
                // delete acts on that row.
                grid.CurrentCell = grid.Rows[0].Cells["Name"];
                form.GetType().GetMethod("tsbDelete_Click", flags).Invoke(form, new object[] { form, EventArgs.Empty });

                // A row added and removed before any save is expected to leave nothing for
                // SaveVendorDiscountTemplates to record, and no message.
                Assert.Null(MessageBoxCloser.Run(((Button)form.Controls.Find("btnSave", true)[0]).PerformClick));
                Assert.Empty(data.Writes);
            }
        }

        /// <summary>Keeps the templates saved to it, giving each added one the next ID, and notes whose filters are read.</summary>
        private class StoredTemplates : RecordingDataAccess
        {
            /// <summary>
            /// IDs passed to GetVendorDiscountTemplateFilters, in call order.
            /// </summary>
            public List<int> FilterTemplateIDs = new List<int>();

            public override DataTable GetVendorDiscountTemplates()
            {
                // Each read gets a fresh copy with every row accepted, so the form never holds the
                // stored table and each reloaded row starts Unchanged.
                DataTable copy = DiscountTemplates.Copy();
                copy.AcceptChanges();
                return copy;
            }

            public override void SaveVendorDiscountTemplates(DataTable Templates)
            {
                // Only Added rows are stored, and each takes as its ID the row count after it is
                // appended: with two stored templates, the first new one gets 3. Edited and
                // deleted rows are not applied to the stored table.
                foreach (DataRow row in Templates.Rows)
                    if (row.RowState == DataRowState.Added)
                        DiscountTemplates.Rows.Add(row.ItemArray)["VendorDiscountTemplateID"] = DiscountTemplates.Rows.Count;
            }

            public override DataTable GetVendorDiscountTemplateFilters(int TemplateID)
            {
                // Returns an empty filter table, so only the requested ID matters to the test.
                FilterTemplateIDs.Add(TemplateID);
                return new DataTable();
            }
        }

        [Fact]
        public void TheFiltersOfANewTemplateAreThoseOfItsSavedIDAndTheGridKeepsItsFilterAndUnsavedRows()
        {
            StoredTemplates data = new StoredTemplates();
            // StoredTemplates is built directly and then initialized with the configuration of a
            // throwaway configured data access.
            data.Initialize("", "", "", Guid.Empty, RecordingDataAccess.Configured("").SchedulerConfiguration, null, "");
            data.DiscountTemplates = new DataTable();
            foreach (string column in new[] { "VendorDiscountTemplateID:Int32", "Name:String", "Description:String", "DiscountType:Byte", "Amount:Decimal", "RateType:Byte",
                "PartInstructionForRateType:String", "DiscountOrder:Int32", "EffectiveDate:DateTime", "ExpirationDate:DateTime", "AlwaysApply:Boolean", "CalculateAcrossShipment:Boolean", "IsDeleted:Boolean" })
                data.DiscountTemplates.Columns.Add(column.Split(':')[0], Type.GetType("System." + column.Split(':')[1]));
            // Spring expired yesterday and Volume has no end date; the visibility assertion below
            // expects only Volume and the new template to be shown.
            data.DiscountTemplates.Rows.Add(1, "Spring", "Spring promotion", (byte)VendorDiscountType.Manual, null, null, null, 1, null, DateTime.Today.AddDays(-1), false, false, false);
            data.DiscountTemplates.Rows.Add(2, "Volume", "Volume discount", (byte)VendorDiscountType.Manual, null, null, null, 2, null, null, false, false, false);

            using (FormVendorDiscountTemplates form = new FormVendorDiscountTemplates())
            {
                form.Initialize(data, null);
                form.Show();
                DataGridView grid = (DataGridView)form.Controls.Find("dgvTemplates", true)[0];
                System.Reflection.BindingFlags flags = System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance;
                form.GetType().GetMethod("tsbAdd_Click", flags).Invoke(form, new object[] { form, EventArgs.Empty });
                // The test treats row 1 of the table behind the grid as Volume, whose edit stays
                // unsaved, and row 2 as the template just added.
                DataTable shown = (DataTable)grid.DataSource;
                shown.Rows[1]["Description"] = "Volume rebate";
                DataRow added = shown.Rows[2];
                added["Name"] = "Freight";
                added["Description"] = "Freight allowance";
                added["DiscountType"] = (byte)VendorDiscountType.Manual;
                grid.CurrentCell = grid.Rows[1].Cells["Filters"];
                // The Filters click is simulated by calling the private cell click handler for
                // grid row 1, wrapped so that any message box is closed.
                MessageBoxCloser.Run(() => form.GetType().GetMethod("dgvTemplates_CellClick", flags).Invoke(form, new object[] { grid, new DataGridViewCellEventArgs(grid.CurrentCell.ColumnIndex, 1) }));

                // Only ID 3 is expected: the two stored rows plus the new one give 3, so the
                // filters are read under the ID the save gave the new template.
                Assert.Equal(new[] { 3 }, data.FilterTemplateIDs);
                // Only visible rows are compared, so the expired Spring template must stay hidden
                // while Volume keeps its unsaved description.
                Assert.Equal(new object[] { "Volume rebate", "Freight allowance" }, grid.Rows.Cast<DataGridViewRow>().Where(r => r.Visible).Select(r => r.Cells["Description"].Value));
                Assert.Null(MessageBoxCloser.Run(((Button)form.Controls.Find("btnSave", true)[0]).PerformClick));
                // Three stored rows mean the final save did not add Freight a second time.
                Assert.Equal(3, data.DiscountTemplates.Rows.Count);
            }
        }

        [Fact]
        public void ALandedCostRangeFilterWhoseMaximumIsBelowItsMinimumIsRefusedEvenWithinOneUnit()
        {
            DataTable filters = new DataTable();
            foreach (string column in new[] { "FilterType", "RangeFilterMethod" })
                filters.Columns.Add(column, typeof(int));
            filters.Columns.Add("Name");
            filters.Columns.Add("RangeMin", typeof(decimal));
            filters.Columns.Add("RangeMax", typeof(decimal));
            // A single base cost range filter whose maximum of 10.40 lies 0.05 below its minimum
            // of 10.45, less than one whole unit.
            DataRow range = filters.Rows.Add((int)LandedCostFilterType.Range, (int)LandedCostRangeFilterMethod.BaseCost, "Small parts", 10.45m, 10.40m);

            // ValidRow is private and is called by reflection on a form that is never shown; false
            // means the row is refused.
            using (FormLandedCostTemplateFilters form = new FormLandedCostTemplateFilters())
                Assert.False((bool)form.GetType().GetMethod("ValidRow", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).Invoke(form, new object[] { range }));
        }
    }
}
