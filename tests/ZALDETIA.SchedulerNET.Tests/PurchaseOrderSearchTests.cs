/*
 * Opens FormPurchaseOrderSearch and FormPrintFaxPurchaseOrders on SearchData, which records each
 * search and answers it from rows the test supplies. The tests reach private controls by
 * reflection through Field, set them as a user would, and click buttons with PerformClick. They
 * then inspect the recorded POSearchData criteria, the grid rows built from the answers, and the
 * orders loaded. App builds a user whose default parent branch decides which branch the search
 * form checks when it opens and after a clear. When Preferences is set, the form restores those
 * stored filters as it opens.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using TormeVex;
using TormeVex.Inventory;
using TormeVex.Purchasing;
using Xunit;
using ZALDETIA.ApplicationObject;
using ZALDETIA.Controls.PropControl;
using ZALDETIA.User;

namespace ZALDETIA.SchedulerNET.Tests
{
    /// <summary>The purchase order search and print/fax list, opened as the scheduler's main window opens them, on data handed in.</summary>
    public class PurchaseOrderSearchTests
    {
        /// <summary>Branches 1 Main and 2 North, vendor 3 Acme; keeps each search's criteria and answers with the rows given.</summary>
        private class SearchData : RecordingDataAccess
        {
            /// <summary>
            /// Every criteria object passed to SearchForPONumber, in call order; tests use Single
            /// to require that exactly one search ran.
            /// </summary>
            public List<POSearchData> Searches = new List<POSearchData>();
            /// <summary>
            /// Rows every search answers with; each call copies them into a new POLimitedInfoList.
            /// </summary>
            public List<POLimitedInfo> Found = new List<POLimitedInfo>();
            /// <summary>
            /// IDs passed to LoadPurchaseOrder, in call order.
            /// </summary>
            public List<int> Loaded = new List<int>();
            /// <summary>
            /// Null unless a test sets it; every preference load then returns it.
            /// </summary>
            public ScanPreferencesList Preferences;

            /// <summary>
            /// Builds a new table on each call, holding branch 1 Main and branch 2 North.
            /// </summary>
            private static DataTable Branches()
            {
                DataTable branches = new DataTable();
                branches.Columns.Add("BranchID", typeof(int));
                branches.Columns.Add("Name");
                branches.Rows.Add(1, "Main");
                branches.Rows.Add(2, "North");
                return branches;
            }

            public override DataTable GetBranches() { return Branches(); }
            /// <summary>
            /// Parent branches are the same two branches, wrapped in a DataSet.
            /// </summary>
            public override DataSet GetParentBranches() { DataSet set = new DataSet(); set.Tables.Add(Branches()); return set; }
            /// <summary>
            /// Every user gets the same parent branches.
            /// </summary>
            public override DataSet GetUserParentBranches(Guid UserID) { return GetParentBranches(); }
            public override VendorLimitedInfoList GetAllVendorsLimitedInfo() { return new VendorLimitedInfoList { new VendorLimitedInfo { ID = 3, Name = "Acme" } }; }
            public override ScanPreferencesList LoadPreferencesScanning(ScanPreferencesEnum Form, string Path) { return Preferences; }
            /// <summary>
            /// Saved preferences are discarded, so a form closing does not alter Preferences.
            /// </summary>
            public override void SavePreferencesScanning(ScanPreferencesList Preferences, string Path) { }
            public override ArrayList GetAllScheduleActiveReports(bool WithDefinition, clsUser User, SchedulerActiveReportTypes Type) { return new ArrayList(); }
            public override ArrayList GetAllScheduleDefaultActiveReports(clsUser User, SchedulerActiveReportTypes Type) { return new ArrayList(); }
            /// <summary>
            /// Records the ID and returns an empty order, so a test can see which orders the
            /// print/fax list fetched.
            /// </summary>
            public override PurchaseOrder LoadPurchaseOrder(int PurchaseOrderID, bool LoadLines) { Loaded.Add(PurchaseOrderID); return new PurchaseOrder(); }

            public override POLimitedInfoList SearchForPONumber(POSearchData Search)
            {
                // The criteria object is kept as passed, so its fields can be checked after the
                // click.
                Searches.Add(Search);
                POLimitedInfoList found = new POLimitedInfoList();
                found.AddRange(Found);
                return found;
            }
        }

        private static SearchData Data()
        {
            SearchData data = new SearchData();
            data.Initialize("", "", "", Guid.Empty, RecordingDataAccess.Configured("").SchedulerConfiguration, null, "");
            return data;
        }

        private static clsApplicationObject App(int DefaultBranch)
        {
            // ParentBranchDefault selects the branch checked by default: 1 is Main, 2 is North,
            // and 0 matches neither.
            return new clsApplicationObject { User = new clsUser { UserName = "buyer", UserID = Guid.NewGuid(), ParentBranchDefault = DefaultBranch } };
        }

        private static FormPurchaseOrderSearch Search(SearchData data, clsApplicationObject app)
        {
            FormPurchaseOrderSearch search = new FormPurchaseOrderSearch(null, data, data.SchedulerConfiguration, app);
            search.Show();
            return search;
        }

        private static T Field<T>(object form, string name)
        {
            // Reads a private instance field by name; if no such field exists, GetField returns
            // null and the call throws NullReferenceException.
            return (T)form.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form);
        }

        private static string Checked(CheckBoxComboBox box)
        {
            // Joins the checked items' texts with a bare comma, unlike the box's own text, which
            // uses ", ".
            return string.Join(",", box.CheckBoxItems.Where(i => i.Checked).Select(i => i.Text));
        }

        [Fact]
        public void ASearchSendsTheChosenFiltersAndCheckedBranchesAndShowsOneRowPerOrderWithItsSalesOrdersJoined()
        {
            SearchData data = Data();
            // Three rows for order 7 (two with sales order 5, one with 7) and one row for order 8;
            // the grid must show only two rows.
            data.Found.Add(new POLimitedInfo { ID = 7, PONumber = "100", SONumber = "5", Vendor = "Acme", Status = PurchaseOrderStatus.PartiallyReceived });
            data.Found.Add(new POLimitedInfo { ID = 7, PONumber = "100", SONumber = "5", Vendor = "Acme", Status = PurchaseOrderStatus.PartiallyReceived });
            data.Found.Add(new POLimitedInfo { ID = 7, PONumber = "100", SONumber = "7", Vendor = "Acme", Status = PurchaseOrderStatus.PartiallyReceived });
            data.Found.Add(new POLimitedInfo { ID = 8, PONumber = "101", Vendor = "Acme", Status = PurchaseOrderStatus.Processed, ShippingCost = 12.5m });
            // The user's default branch is 2, so the form opens with North checked.
            using (FormPurchaseOrderSearch search = Search(data, App(2)))
            {
                CheckBoxComboBox receiving = Field<CheckBoxComboBox>(search, "chkcomboRcvBranch");
                Assert.Equal("North", Checked(receiving));
                Assert.Equal("North", receiving.Text);
                // Checks Main, branch 1, as a manufacturing branch.
                Field<CheckBoxComboBox>(search, "chkcomboMfgBranch").CheckBoxItems[0].Checked = true;
                Field<TextBox>(search, "txtPONumber").Text = "100";
                // Index 1 is Acme, whose ID 3 must reach the criteria.
                Field<ComboBox>(search, "comboAutoVendor").SelectedIndex = 1;
                ComboBox status = Field<ComboBox>(search, "comboAutoStatus");
                status.SelectedItem = "Partially Received";

                Field<ToolStripButton>(search, "btnSearch").PerformClick();

                // Single fails unless the click ran exactly one search.
                POSearchData criteria = data.Searches.Single();
                Assert.Equal("100", criteria.PONumber);
                Assert.Equal(3, criteria.VendorID);
                Assert.Equal(PurchaseOrderStatus.PartiallyReceived, criteria.SearchStatus);
                Assert.Equal(PurchaseOrderType.All, criteria.PurchaseOrderType);
                // Checked branches are sent as ID strings: receiving North gives "2",
                // manufacturing Main gives "1", and no shipping branch gives an empty string.
                Assert.Equal("2", criteria.ParentBranchID);
                Assert.Equal("1", criteria.ManufacturingBranches);
                Assert.Equal("", criteria.ShippingBranches);
                // With no start date chosen, StartDate stays at DateTime.MinValue.
                Assert.Equal(DateTime.MinValue, criteria.StartDate);

                DataGridView grid = Field<DataGridView>(search, "dgvSearch");
                // Order 7's repeated sales order 5 appears once, joined to 7 with "; ". Order 8's
                // Processed status shows as Closed, and its 12.5 ship cost is formatted with the
                // invariant culture.
                Assert.Equal(new[] { "100|5; 7|Partially Received|", "101||Closed|12.5" }, grid.Rows.Cast<DataGridViewRow>().Select(r =>
                    r.Cells["chPONumber"].Value + "|" + r.Cells["chSONumber"].Value + "|" + r.Cells["chStatus"].Value + "|" + Convert.ToString(r.Cells["chShipCost"].Value, System.Globalization.CultureInfo.InvariantCulture)));
                // Each row keeps its POLimitedInfo in Tag; the second row's is order 8.
                Assert.Equal(8, ((POLimitedInfo)grid.Rows[1].Tag).ID);
            }
        }

        [Fact]
        public void ClearingTheSearchLeavesOnlyTheUsersDefaultBranchChecked()
        {
            SearchData data = Data();
            using (FormPurchaseOrderSearch search = Search(data, App(1)))
            {
                CheckBoxComboBox receiving = Field<CheckBoxComboBox>(search, "chkcomboRcvBranch");
                CheckBoxComboBox shipping = Field<CheckBoxComboBox>(search, "chkcomboShipBranch");
                // Item 1 is North in both boxes, so each box now has both branches checked.
                receiving.CheckBoxItems[1].Checked = true;
                shipping.CheckBoxItems[1].Checked = true;
                Assert.Equal("Main, North", receiving.Text);

                // Clearing comes before the search, so the criteria sent reflect the cleared
                // state.
                Field<ToolStripButton>(search, "btnClear").PerformClick();
                Field<ToolStripButton>(search, "btnSearch").PerformClick();

                // The clear puts back only the user's default branch, Main, in receiving and
                // leaves shipping empty.
                Assert.Equal("Main", Checked(receiving));
                Assert.Equal("", Checked(shipping));
                Assert.Equal("1", data.Searches.Single().ParentBranchID);
                Assert.Equal("", data.Searches.Single().ShippingBranches);
                // With no rows found, the grid shows a single placeholder row.
                Assert.Equal("No PO is found", Field<DataGridView>(search, "dgvSearch").Rows[0].Cells["chPONumber"].Value);
            }
        }

        [Fact]
        public void AStoredFilterThatDoesNotParseEndsTheRestoreThereAndKeepsTheFiltersBeforeIt()
        {
            SearchData data = Data();
            data.Preferences = new ScanPreferencesList();
            // Stored in this order: a PO number, the start-date check, a start date that cannot be
            // parsed, and then a vendor.
            foreach (string[] pref in new[] { new[] { "PONumber", "100" }, new[] { "StartChecked", "true" }, new[] { "StartDate", "not a date" }, new[] { "Vendor", "Acme" } })
                data.Preferences.Add(new ScanPreferences { Name = pref[0], Value = pref[1] });
            using (FormPurchaseOrderSearch search = Search(data, App(0)))
            {
                // The two filters before the bad date are restored.
                Assert.Equal("100", Field<TextBox>(search, "txtPONumber").Text);
                Assert.True(Field<DateTimePicker>(search, "dtpPurchaseStartDate").Checked);
                // Vendor comes after the bad date, so Acme is never applied.
                Assert.Equal("", Field<ComboBox>(search, "comboAutoVendor").Text);
            }
        }

        [Fact]
        public void ThePrintFaxListShowsUnsentOrdersCheckedAndSendsOnlyTheCheckedOnesThroughTheChooser()
        {
            SearchData data = Data();
            data.Found.Add(new POLimitedInfo { ID = 7, PONumber = "100", Vendor = "Acme", POMethod = POFaxEmailMethods.Email, IsSent = false });
            // Two unsent orders, one sent by email and one with NoFax.
            data.Found.Add(new POLimitedInfo { ID = 8, PONumber = "101", Vendor = "Acme", POMethod = POFaxEmailMethods.NoFax, IsSent = false });
            using (FormPrintFaxPurchaseOrders list = new FormPrintFaxPurchaseOrders())
            {
                // Initializing and showing the list runs its first search.
                list.Initialize(null, data, App(0));
                list.Show();
                POSearchData first = data.Searches.Single();
                // The opening search asks only for unsent orders and sets both ExcludeNonePOMethod
                // and FilterCancelled.
                Assert.Equal(false, first.IsSent);
                Assert.True(first.ExcludeNonePOMethod && first.FilterCancelled);
                DataGridView grid = Field<DataGridView>(list, "dgvPurchaseOrders");
                // Every row starts out checked.
                Assert.All(grid.Rows.Cast<DataGridViewRow>(), r => Assert.True((bool)r.Cells["chCheck"].Value));

                // Unchecking order 7 leaves only order 8 to send.
                grid.Rows[0].Cells["chCheck"].Value = false;
                List<string> buttons = new List<string>();
                // The send click opens a chooser; the texts of the buttons on its FlowLayoutPanels
                // are collected before it is cancelled.
                MessageBoxCloser.Answer(() => Field<Button>(list, "btnSend").PerformClick(), dialog =>
                {
                    buttons.AddRange(dialog.Controls.OfType<FlowLayoutPanel>().SelectMany(p => p.Controls.OfType<Button>()).Select(b => b.Text));
                    return DialogResult.Cancel;
                });

                // Only order 8, still checked, was loaded.
                Assert.Equal(new[] { 8 }, data.Loaded);
                // For these orders the chooser offers Send but not Print.
                Assert.Contains("Send", buttons);
                Assert.DoesNotContain("Print", buttons);
                // The send click led to exactly one further search.
                Assert.Equal(2, data.Searches.Count);
            }
        }
    }
}
