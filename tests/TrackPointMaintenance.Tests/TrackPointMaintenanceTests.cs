/*
 * Exercises TrackPoint mass maintenance, both as FormScheduler opens it by its screen path and as
 * its tab controls work on hand-made DataSets. Window builds a scheduler whose encrypted config
 * turns the feature on and whose user holds the given rights; since the data access has no
 * connection, the screen's own load fails, and Export then swaps in a test DataSet through
 * reflection and reruns InitializeControls. TrackPointData builds the tables, with types taken
 * from the column names, plus the relations from AddRelations, and PartsData extends it with
 * IsDeleted and the parts and discount tables. Each test has its own temp folder, removed in
 * Dispose together with FormScheduler's thread exception handler.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using System.Xml;
using TormeVex.Security;
using Xunit;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.ApplicationObject;
using ZALDETIA.SchedulerNET;
using ZALDETIA.User;

namespace TrackPointMaintenance.Tests
{
    /// <summary>TrackPoint mass maintenance, opened from the scheduler's main window, and the rules its tabs check.</summary>
    public class TrackPointMaintenanceTests : IDisposable
    {
        /// <summary>
        /// xUnit builds a new instance for each test, so each test writes its config into a folder
        /// of its own.
        /// </summary>
        private readonly string m_sFolder = Path.Combine(Path.GetTempPath(), "trackpoint-" + Guid.NewGuid().ToString("N"));

        public TrackPointMaintenanceTests()
        {
            Directory.CreateDirectory(m_sFolder);
        }

        public void Dispose()
        {
            Directory.Delete(m_sFolder, true);
            // Removes any thread exception handler kept under FormScheduler's type, so none is
            // left over for the next test.
            ThreadExceptionHandlers.Remove(typeof(FormScheduler));
        }

        private SchedulerConfiguration Config()
        {
            // Each call writes the encrypted scheduler config anew with TrackPointMassMaintenance
            // on, and SchedulerConfiguration reads it back from the folder.
            new Encryption().Encrypt("<scheduler><config TrackPointMassMaintenance=\"true\" /></scheduler>", Path.Combine(m_sFolder, "scheduler.config.enc"));
            return new SchedulerConfiguration(m_sFolder, "");
        }

        private FormScheduler Window(string Rights)
        {
            SchedulerConfiguration config = Config();
            // The given rights go inside the security root; an empty string grants nothing, and
            // then the screen is not offered.
            clsUser user = new clsUser { UserName = "planner", UserID = Guid.NewGuid(), SecurityXML = "<ZALDETIASecurity>" + Rights + "</ZALDETIASecurity>" };
            BaseDataAccess data = new BaseDataAccess();
            // The data access gets empty strings and Guid.Empty, so the screen's load has nothing
            // to connect to and reports an error naming ConnectionString.
            data.Initialize("", "", "", Guid.Empty, config, user, "");
            return new FormScheduler(new clsApplicationObject { User = user, AppConfig = new clsApplicationConfiguration() }, data, config);
        }

        [Fact]
        public void TheMainWindowOpensMassMaintenanceWhichReportsTheRefusedLoadOfTheTrackPointData()
        {
            using (FormScheduler window = Window("<MPTrackPointMassMaintenance Value=\"1\" />"))
            {
                window.Show();
                Form screen = null;
                string error = null;
                // Answer runs the open, answers each dialog that comes up, and returns what it
                // recorded for them; here it is one entry, "Error", whose textError box is read.
                List<string> dialogs = MessageBoxCloser.Answer(() => screen = (Form)window.OpenScreen("Inventory/TrackPoint Mass Maintenance"), dialog =>
                {
                    error = dialog.Controls.Find("textError", true).Single().Text;
                    return DialogResult.OK;
                });

                Assert.IsType<FormMaintenanceMain>(screen);
                Assert.Equal(new[] { "Error" }, dialogs);
                Assert.Contains("ConnectionString", error);
                screen.Dispose();
            }
        }

        /// <summary>Mass maintenance opened from the main window on the TrackPoint data the database would have given (SQL Server, not here), and its Export button.</summary>
        private static ToolStripItem Export(FormScheduler window, DataSet ds, out Form screen)
        {
            // These columns are added to the tables before the screen is opened on them.
            ds.Tables["ItemGroups"].Columns.Add("Name");
            ds.Tables["ParentBranches"].Columns.Add("IsActive", typeof(bool));
            ds.Tables["Vendors"].Columns.Add("IsDeleted", typeof(bool));
            ds.Tables["UnitsOfMeasure"].Columns.Add("Status", typeof(bool));
            window.Show();
            Form opened = null;
            // The error dialog from the refused load is answered with OK.
            MessageBoxCloser.Answer(() => opened = (Form)window.OpenScreen("Inventory/TrackPoint Mass Maintenance"), dialog => DialogResult.OK);
            // The private m_dsTrackPoint field is replaced with the test's data, and
            // InitializeControls is called with false so that the controls bind to it.
            typeof(FormMaintenanceMain).GetField("m_dsTrackPoint", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(opened, ds);
            typeof(FormMaintenanceMain).GetMethod("InitializeControls", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(opened, new object[] { false });
            screen = opened;
            // The screen is handed back through the out parameter; the method's result is the
            // Export button of tsMain, found by name.
            return ((ToolStrip)screen.Controls.Find("tsMain", true).Single()).Items["tsbtnExport"];
        }

        [Fact]
        public void AnExportAfterARetriedOneStillShowsItsErrors()
        {
            DataSet ds = PartsData();
            // Added after AcceptChanges, so this row is Added, and its one-space code counts as
            // empty.
            DataRow blank = ds.Tables["ItemMasters"].Rows.Add(3, " ", "Blank", 0, 0);
            using (FormScheduler window = Window("<MPTrackPointMassMaintenance Value=\"1\" />"))
            {
                Form screen;
                ToolStripItem export = Export(window, ds, out screen);
                // The blank code fails validation, and the errors form opens; Single also checks
                // that there is just one such form.
                export.PerformClick();
                Form errors = Application.OpenForms.OfType<FormViewErrors>().Single();

                // Retried once the code is typed, the export passes validation and ends with its save refused.
                blank["Code"] = "DOOR-3";
                MessageBoxCloser.Answer(((Button)errors.Controls.Find("btnRetryExport", true).Single()).PerformClick, dialog => DialogResult.OK);
                // The code is blanked again, so the second export has to fail validation once
                // more.
                blank["Code"] = " ";
                export.PerformClick();

                // After the retry, the errors form must come back and be visible.
                Assert.True(Application.OpenForms.OfType<FormViewErrors>().Single().Visible);
                screen.Dispose();
            }
        }

        [Fact]
        public void AnExportWhoseSaveIsRefusedKeepsTheEditsForTheChangeHistory()
        {
            using (FormScheduler window = Window("<MPTrackPointMassMaintenance Value=\"1\" />"))
            {
                Form screen;
                ToolStripItem export = Export(window, PartsData(), out screen);
                // Reads ChangeList anew on each call, so the later check sees the list as it
                // stands after the export.
                Func<InventoryChangeList> changes = () => ((ItemMastersControl)screen.Controls.Find("itemMastersControl1", true).Single()).ChangeList;
                changes().Add("1", "Code", "DOOR-1", "DOOR-9");

                // The export passes validation, but its save is refused with one error dialog.
                Assert.Equal(new[] { "Error" }, MessageBoxCloser.Answer(export.PerformClick, dialog => DialogResult.OK));
                // After the refused save, item master 1's change is still in the list.
                Assert.Equal(new[] { "1" }, changes().Changes.Keys);
                screen.Dispose();
            }
        }

        [Fact]
        public void TheMainWindowOffersMassMaintenanceOnlyToAUserWithTheRight()
        {
            using (FormScheduler window = Window(""))
            {
                // Without the right, the screen path is missing from the window's list of screens.
                Assert.DoesNotContain("Inventory/TrackPoint Mass Maintenance", window.Screens);
            }
        }

        /// <summary>A TrackPoint data set as the database gives it, with the columns these tests use.</summary>
        private static DataSet TrackPointData()
        {
            DataSet ds = new DataSet();
            Dictionary<string, string[]> tables = new Dictionary<string, string[]>
            {
                { "ParentBranches", new[] { "BranchID" } }, { "Branches", new[] { "BranchID", "ParentBranchID", "Name", "IsActive" } },
                { "BranchSubLocations", new[] { "BranchID" } }, { "Vendors", new[] { "VendorID" } }, { "ItemGroups", new[] { "GroupID" } },
                { "ItemTypes", new[] { "ItemTypeID" } }, { "ItemMasters", new[] { "ID", "Code", "Description", "GroupID", "ItemTypeID" } },
                { "ItemLocations", new[] { "ItemMasterID", "BranchID" } }, { "VendorPartLocations", new[] { "ItemMasterID", "BranchID", "VendorID" } },
                { "UnitsOfMeasure", new[] { "ItemMasterID", "UnitName", "IsResellUoM", "IsCutLengthUoM" } },
                { "ItemMasterStandardCosting", new[] { "ItemMasterID" } },
                { "ParadigmPlusParts_Parts", new[] { "PartNumber", "PartDescription", "UnitOfMeasure", "CutLengthUnitOfMeasure" } },
            };
            // Each table gets its columns, typed from the name: ending in ID gives int
            // (ParentBranchID, ItemMasterID), starting with Is gives bool (IsResellUoM), any other
            // name gives string (UnitName).
            foreach (KeyValuePair<string, string[]> table in tables)
            {
                DataTable t = ds.Tables.Add(table.Key);
                foreach (string column in table.Value)
                    t.Columns.Add(column, column.EndsWith("ID") ? typeof(int) : column.StartsWith("Is") ? typeof(bool) : typeof(string));
            }
            // Relations are added only after every table and column exists.
            TrackPointMaintenanceDataAccess.AddRelations(ds);
            ds.Tables["ItemMasters"].Rows.Add(1, "DOOR-1", "Door", 0, 0);
            ds.Tables["ItemMasters"].Rows.Add(2, "DOOR-2", "Door", 0, 0);
            ds.Tables["Branches"].Rows.Add(10, 0, "North", true);
            ds.Tables["Branches"].Rows.Add(20, 0, "South", true);
            ds.Tables["ItemLocations"].Rows.Add(1, 10);
            // Accepting makes the starting rows Unchanged, so rows that a test adds later are
            // Added, and changes to these rows show as Modified.
            ds.AcceptChanges();
            return ds;
        }

        [Fact]
        public void SavingCommitsAValueStillBeingTypedInTheGridOfEveryOtherTab()
        {
            DataSet ds = PartsData();
            // Each pair is a grid's name and the column its tested cell is bound to.
            string[][] tabs =
            {
                new[] { "dgvItemGroups", "Name" }, new[] { "dgvVendor", "Name" }, new[] { "dgvItemLocations", "GLAccountNumber" }, new[] { "dgvUnitsOfMeasure", "UnitName" },
                new[] { "dgvStandardCosting", "StandardCost" }, new[] { "dgvVendorPartLocations", "VendorPartNumber" }, new[] { "dgvParadigmPlusParts", "PartDescription" },
            };
            // Each table gets one row tied to item master 1, branch 10 or vendor 5, adding first
            // any column the tab's grid needs that the base data lacks.
            ds.Tables["ItemGroups"].Rows.Add(1);
            ds.Tables["Vendors"].Columns.Add("Name");
            ds.Tables["Vendors"].Rows.Add(5);
            ds.Tables["ItemLocations"].Columns.Add("GLAccountNumber");
            ds.Tables["UnitsOfMeasure"].Rows.Add(1, "EA", false, false);
            ds.Tables["ItemMasterStandardCosting"].Columns.Add("StandardCost", typeof(decimal));
            ds.Tables["ItemMasterStandardCosting"].Rows.Add(1, 2m);
            ds.Tables["VendorPartLocations"].Columns.Add("VendorPartNumber");
            ds.Tables["VendorPartLocations"].Rows.Add(1, 10, 5, "V-1");
            ds.Tables["ParadigmPlusParts_Parts"].Rows.Add("DOOR-1", "Part", "EA", "EA");
            using (FormScheduler window = Window("<MPTrackPointMassMaintenance Value=\"1\" />"))
            {
                Form screen;
                // Only the opened screen is used; the returned Export button is not.
                Export(window, ds, out screen);
                // Status is set only now, since Export added that column, and AcceptChanges leaves
                // every row Unchanged again.
                ds.Tables["UnitsOfMeasure"].Rows[0]["Status"] = true;
                ds.AcceptChanges();
                // The tabs' filters as their toolbars set them (the units' Status column came with the screen's load).
                ((UnitsOfMeasureControl)screen.Controls.Find("unitsOfMeasureControl1", true).Single()).SetUnitsOfMeasureFilters();
                ((StandardCostingControl)screen.Controls.Find("standardCostingControl1", true).Single()).SetStandardCostingFilters();
                ((VendorPartLocationsControl)screen.Controls.Find("vendorPartLocationsControl1", true).Single()).SetVendorPartLocationFilters();
                // The parts tab is set up when the parts database is configured (not here).
                ((ParadigmPlusPartsControl)screen.Controls.Find("paradigmPlusPartsControl1", true).Single()).Initialize(ds, new BindingSource(), null, false);
                List<string> lost = new List<string>();
                foreach (string[] tab in tabs)
                {
                    DataGridView grid = (DataGridView)screen.Controls.Find(tab[0], true).Single();
                    Control control = grid.Parent;
                    // Climbs from the grid to the nearest parent that has a public
                    // CommitCurrentChanges method, the one that this tab's save would call.
                    while (control.GetType().GetMethod("CommitCurrentChanges") == null)
                        control = control.Parent;
                    // Selects every tab page above the grid, on each level of nested tabs, so the
                    // grid's page is the one shown.
                    for (Control page = grid; page != null; page = page.Parent)
                        if (page is TabPage)
                            ((TabControl)page.Parent).SelectedTab = (TabPage)page;
                    // The cell bound to the tested column in row 0 becomes current and is put in
                    // edit mode; "7" sits only in the editing control, marked dirty, and has not
                    // reached the row yet.
                    grid.CurrentCell = grid.Rows[0].Cells[grid.Columns.Cast<DataGridViewColumn>().First(c => c.DataPropertyName == tab[1]).Index];
                    grid.BeginEdit(true);
                    grid.EditingControl.Text = "7";
                    grid.NotifyCurrentCellDirty(true);
                    // Calls the tab's commit through reflection, since the container types differ
                    // from tab to tab.
                    control.GetType().GetMethod("CommitCurrentChanges").Invoke(control, null);
                    // Reads the bound DataRow itself; each tab where "7" did not arrive is
                    // collected, so one failure names all of them.
                    if (Convert.ToString(((DataRowView)grid.Rows[0].DataBoundItem).Row[tab[1]]) != "7")
                        lost.Add(tab[0]);
                }
                Assert.Empty(lost);
                screen.Dispose();
            }
        }

        [Fact]
        public void AnItemMasterNeedsACodeThatNoOtherItemMasterHasWhileUnchangedOnesAreNotChecked()
        {
            DataSet ds = TrackPointData();
            // Both rows are Added. "door-1" differs from DOOR-1 only in case, and " " is blank.
            // DOOR-1 itself is Unchanged.
            ds.Tables["ItemMasters"].Rows.Add(3, "door-1", "Copy", 0, 0);
            ds.Tables["ItemMasters"].Rows.Add(4, " ", "Blank", 0, 0);
            using (ItemMastersControl control = new ItemMastersControl())
            {
                control.Initialize(ds, null, null);
                DataTable errors;

                Assert.False(control.ValidateData(out errors));
                // Only the two added rows are reported: the copy clashes with DOOR-1 without case
                // mattering, and DOOR-1 itself is not checked. A blank code shows as <Empty>, and
                // sorting makes the order stable.
                Assert.Equal(new[] { "<Empty>|The code is required.", "door-1|The code is used by another item master." },
                    errors.Rows.Cast<DataRow>().Select(r => r["Identifier"] + "|" + r["ErrorMessage"]).OrderBy(s => s));

                // With unique codes on both added rows, validation passes.
                ds.Tables["ItemMasters"].Rows[2]["Code"] = "DOOR-3";
                ds.Tables["ItemMasters"].Rows[3]["Code"] = "DOOR-4";
                Assert.True(control.ValidateData(out errors));
            }
        }

        [Fact]
        public void TheParentBranchesTabOpensOnTheActiveParentBranchesWithoutBranch0AsItsShowInactiveButtonLeavesThem()
        {
            DataSet ds = TrackPointData();
            ds.Tables["ItemGroups"].Columns.Add("Name");
            DataTable parents = ds.Tables["ParentBranches"];
            parents.Columns.Add("Name");
            parents.Columns.Add("IsActive", typeof(bool));
            // Branch 0 is active, 1 is active and 2 is inactive.
            parents.Rows.Add(0, "(none)", true);
            parents.Rows.Add(1, "East", true);
            parents.Rows.Add(2, "West", false);
            using (Form form = new Form())
            using (ParentBranchesControl control = new ParentBranchesControl())
            {
                DataGridView grid = Tab(form, control, () => control.Initialize(ds, Config(), null), "dgvParentBranches");
                ToolStripItem showInactive = ((ToolStrip)control.Controls.Find("tsBranches", true).Single()).Items["tsbtnShowInactive"];
                // The grid's placeholder new row is left out; only bound rows give their BranchID.
                Func<int[]> shown = () => grid.Rows.Cast<DataGridViewRow>().Where(r => !r.IsNewRow).Select(r => (int)((DataRowView)r.DataBoundItem)["BranchID"]).ToArray();

                // At first only 1 shows: 2 is inactive, and 0 is left out although it is active.
                Assert.Equal(new[] { 1 }, shown());
                showInactive.PerformClick();
                // The button shows inactive branches as well, yet 0 never appears; a second click
                // hides them again.
                Assert.Equal(new[] { 1, 2 }, shown());
                showInactive.PerformClick();
                Assert.Equal(new[] { 1 }, shown());
            }
        }

        [Fact]
        public void SavingCommitsANameStillBeingTypedInTheBranchesAndParentBranchesGrids()
        {
            DataSet ds = TrackPointData();
            ds.Tables["ItemGroups"].Columns.Add("Name");
            DataTable parents = ds.Tables["ParentBranches"];
            parents.Columns.Add("Name");
            parents.Columns.Add("IsActive", typeof(bool));
            parents.Rows.Add(1, "East", true);
            // Accepted, so the only change seen later is the typed name.
            ds.AcceptChanges();
            using (Form form = new Form())
            using (ParentBranchesControl parentBranches = new ParentBranchesControl())
            using (BranchesControl branches = new BranchesControl())
            {
                // The branches control is added and initialized first; Tab then shows the form
                // that holds both controls.
                form.Controls.Add(branches);
                branches.Initialize(ds, null);
                DataGridView parentGrid = Tab(form, parentBranches, () => parentBranches.Initialize(ds, Config(), null), "dgvParentBranches");
                // Each grid is paired with its own control's CommitCurrentChanges.
                foreach (Tuple<DataGridView, Action> tab in new[] { Tuple.Create(parentGrid, (Action)parentBranches.CommitCurrentChanges), Tuple.Create(branches.Controls.OfType<DataGridView>().Single(), (Action)branches.CommitCurrentChanges) })
                {
                    DataGridView grid = tab.Item1;
                    grid.CurrentCell = grid.Rows[0].Cells[grid.Columns.Cast<DataGridViewColumn>().First(c => c.DataPropertyName == "Name").Index];
                    grid.BeginEdit(true);
                    grid.EditingControl.Text = "Renamed";
                    grid.NotifyCurrentCellDirty(true);
                    tab.Item2();
                    // The typed name reached the bound DataRow through that grid's commit.
                    Assert.Equal("Renamed", ((DataRowView)grid.Rows[0].DataBoundItem).Row["Name"]);
                }
            }
        }

        [Fact]
        public void AnActiveBranchNeedsANameButAnInactiveOneDoesNot()
        {
            DataSet ds = TrackPointData();
            using (BranchesControl control = new BranchesControl())
            {
                control.Initialize(ds, null);
                DataTable errors;
                // A new inactive branch with an empty name is valid.
                ds.Tables["Branches"].Rows.Add(30, 0, "", false);
                Assert.True(control.AllBranchesValid(out errors));

                // North is an active branch, and with its name null the check fails, reporting the
                // error in its first row.
                ds.Tables["Branches"].Rows[0]["Name"] = DBNull.Value;
                Assert.False(control.AllBranchesValid(out errors));
                Assert.Equal("The name is required.", errors.Rows[0]["ErrorMessage"]);
            }
        }

        [Fact]
        public void AChangedVendorNeedsANameAndAMaxPurchaseOrderCostOfAtLeastZeroUnlessItIsDeleted()
        {
            DataSet ds = TrackPointData();
            ds.Tables.Add("VendorTerms");
            DataTable vendors = ds.Tables["Vendors"];
            vendors.Columns.Add("Name");
            vendors.Columns.Add("IsDeleted", typeof(bool));
            vendors.Columns.Add("MaxTotalPurchaseOrderCost");
            // Each row is Added. Vendor 1 has no name; vendor 2, Acme, has IsDeleted null and a
            // cost of -5; vendor 3 has both faults but is deleted.
            vendors.Rows.Add(1, "", false, "100");
            vendors.Rows.Add(2, "Acme", null, "-5");
            vendors.Rows.Add(3, "", true, "-5");
            using (VendorControl control = new VendorControl())
            {
                control.Initialize(ds, new TrackPointMaintenanceDataAccess(Config(), null, false), null);
                DataTable errors;

                Assert.False(control.AllVendorsValid(out errors));
                // Only vendors 1 and 2 are reported, each for its own fault, and the deleted
                // vendor 3 is passed over; a vendor without a name is identified as <Empty>.
                Assert.Equal(new[] { "<Empty>|The name is required.", "Acme|The max total purchase order cost must be a numeric value greater than or equal to zero." },
                    errors.Rows.Cast<DataRow>().Select(r => r["Identifier"] + "|" + r["ErrorMessage"]).OrderBy(t => t));

                vendors.Rows[0]["Name"] = "Zenith";
                // Zero is accepted, as the cost only has to be at least zero.
                vendors.Rows[1]["MaxTotalPurchaseOrderCost"] = "0";
                Assert.True(control.AllVendorsValid(out errors));
            }
        }

        [Fact]
        public void TheBranchesTabsAddItemLocationsGivesTheSelectedItemMastersALocationOnlyWhereTheyHaveNoneLeavingDeletedItemsAndInactiveBranches()
        {
            DataSet ds = TrackPointData();
            // Item master 2 is deleted, branch 30 is inactive, and item master 1 already has a
            // location at branch 10.
            ds.Tables["ItemMasters"].Columns.Add("IsDeleted", typeof(bool));
            ds.Tables["ItemMasters"].Rows[1]["IsDeleted"] = true;
            ds.Tables["Branches"].Rows.Add(30, 0, "Closed", false);
            using (Form form = new Form())
            using (ItemMastersControl items = new ItemMastersControl { Dock = DockStyle.Left })
            using (BranchesControl branches = new BranchesControl { Dock = DockStyle.Right })
            {
                form.Controls.Add(items);
                form.Controls.Add(branches);
                items.Initialize(ds, null, null);
                branches.Initialize(ds, null);
                // As FormMaintenanceMain's branchesControl1_AddItemLocations hands the branches on.
                branches.AddItemLocations += (sender, e) => items.AddNewItemLocationsToSelectedItemMasters(e.BranchIDs);
                form.Show();
                DataGridView grid = items.Controls.OfType<DataGridView>().Single();
                // A cell is selected in each item master row, and every branch (10, 20, 30) is
                // selected.
                grid.ClearSelection();
                grid.Rows[0].Cells[1].Selected = true;
                grid.Rows[1].Cells[1].Selected = true;
                branches.Controls.OfType<DataGridView>().Single().SelectAll();

                branches.Controls.OfType<ToolStrip>().Single().Items.Cast<ToolStripItem>().Single(b => b.Text == "Add Item Locations").PerformClick();

                // Only 1/20 is added: 1/10 already existed, item master 2 is deleted and branch 30
                // is inactive. The new row's state is Added.
                Assert.Equal(new[] { "1/10", "1/20" }, ds.Tables["ItemLocations"].Rows.Cast<DataRow>().Select(r => r["ItemMasterID"] + "/" + r["BranchID"]));
                Assert.Equal(DataRowState.Added, ds.Tables["ItemLocations"].Rows[1].RowState);
            }
        }

        [Fact]
        public void AnItemMasterRowCopiedByItsHeaderPastesOverAnotherRowColumnForColumn()
        {
            DataSet ds = TrackPointData();
            using (Form form = new Form())
            using (ItemMastersControl items = new ItemMastersControl { Dock = DockStyle.Fill })
            {
                form.Controls.Add(items);
                items.Initialize(ds, null, null);
                form.Show();
                DataGridView grid = items.Controls.OfType<DataGridView>().Single();
                ToolStripItemCollection buttons = items.Controls.OfType<ToolStrip>().Single().Items;
                grid.ClearSelection();
                // The whole of row 0 is selected and copied, then pasted over row 1.
                grid.Rows[0].Selected = true;
                buttons.Cast<ToolStripItem>().Single(b => b.Text == "Copy").PerformClick();
                grid.ClearSelection();
                grid.Rows[1].Selected = true;

                Assert.Null(MessageBoxCloser.Run(buttons.Cast<ToolStripItem>().Single(b => b.Text == "Paste").PerformClick));

                // Every value of row 0 lands in row 1, the ID 1 included.
                Assert.Equal(new object[] { 1, "DOOR-1", "Door", 0, 0 }, ds.Tables["ItemMasters"].Rows[1].ItemArray);
            }
        }

        [Fact]
        public void AnItemGroupRowCopiedPastesOverAnotherRowColumnForColumnPastItsHiddenColumns()
        {
            DataSet ds = PartsData();
            // The table's columns become GroupID, then AutomateInventoryCalculations, then Name,
            // which Export adds.
            ds.Tables["ItemGroups"].Columns.Add("AutomateInventoryCalculations", typeof(bool));
            ds.Tables["ItemGroups"].Rows.Add(1, true);
            ds.Tables["ItemGroups"].Rows.Add(2, false);
            using (FormScheduler window = Window("<MPTrackPointMassMaintenance Value=\"1\" />"))
            {
                Form screen;
                Export(window, ds, out screen);
                ds.Tables["ItemGroups"].Rows[0]["Name"] = "Glass";
                ds.Tables["ItemGroups"].Rows[1]["Name"] = "Frames";
                ds.AcceptChanges();
                Control groups = screen.Controls.Find("itemGroupsControl1", true).Single();
                ((TabControl)groups.Parent.Parent).SelectedTab = (TabPage)groups.Parent;
                DataGridView grid = (DataGridView)groups.Controls.Find("dgvItemGroups", true).Single();
                ToolStripItemCollection buttons = ((ToolStrip)groups.Controls.Find("tsItemGroups", true).Single()).Items;
                grid.ClearSelection();
                grid.Rows[0].Selected = true;
                buttons["tsbtnCopy"].PerformClick();
                grid.ClearSelection();
                grid.Rows[1].Selected = true;

                Assert.Null(MessageBoxCloser.Run(buttons["tsbtnPaste"].PerformClick));

                // Row 1 keeps GroupID 2, while its flag and its name come from row 0.
                Assert.Equal(new object[] { 2, true, "Glass" }, ds.Tables["ItemGroups"].Rows[1].ItemArray);
                screen.Dispose();
            }
        }

        [Fact]
        public void APartTakesItsResellAndCutLengthUnitsFromItsItemMaster()
        {
            DataSet ds = TrackPointData();
            // Item master 1 has EA flagged as its resell unit and FT as its cut length unit; the
            // part row starts with "Old" and no units.
            ds.Tables["UnitsOfMeasure"].Rows.Add(1, "EA", true, false);
            ds.Tables["UnitsOfMeasure"].Rows.Add(1, "FT", false, true);
            DataRow part = ds.Tables["ParadigmPlusParts_Parts"].Rows.Add("DOOR-1", "Old", null, null);

            // The part row is passed by ref together with the data set.
            new TrackPointMaintenanceDataAccess(null, null, true).UpdateParadigmPlusPartFromItemMaster(ref part, ds, true);

            // The part takes Door as its description, EA as its unit and FT as its cut length
            // unit, all from item master 1.
            Assert.Equal(new object[] { "DOOR-1", "Door", "EA", "FT" }, part.ItemArray);
        }

        private static DataSet PartsData()
        {
            DataSet ds = TrackPointData();
            ds.Tables["ItemMasters"].Columns.Add("IsDeleted", typeof(bool));
            // Each parts table is named "ParadigmPlusParts_" plus its name; the Parts table that
            // TrackPointData made is kept, not added twice.
            foreach (string table in TrackPointMaintenanceDataAccess.PartTables)
                if (!ds.Tables.Contains("ParadigmPlusParts_" + table))
                    ds.Tables.Add("ParadigmPlusParts_" + table);
            // The discount tables are added under their own names, with no columns.
            foreach (string table in TrackPointMaintenanceDataAccess.PartDiscountTables)
                ds.Tables.Add(table);
            return ds;
        }

        [Fact]
        public void ThePartsTabOffersTheDiscountCodesAndDiscountsOfThePartsDatabaseAsTheDataAccessLoadsThem()
        {
            DataSet ds = PartsData();
            // The discount codes and discounts tables each get the columns shown here and one row.
            ds.Tables["DiscountCodes"].Columns.Add("Name");
            ds.Tables["DiscountCodes"].Rows.Add("DC-10");
            ds.Tables["Discounts"].Columns.Add("DiscountName");
            ds.Tables["Discounts"].Columns.Add("DisplayName");
            ds.Tables["Discounts"].Rows.Add("D10", "Ten percent");
            using (ParadigmPlusPartsControl control = new ParadigmPlusPartsControl())
            {
                control.Initialize(ds, new BindingSource(), null, false);
                DataGridView grid = (DataGridView)control.Controls.Find("dgvParadigmPlusParts", true).Single();

                // Each combo column's BindingSource holds the single row of its table.
                Assert.Equal(1, ((BindingSource)((DataGridViewComboBoxColumn)grid.Columns["cboDiscountCodeName"]).DataSource).Count);
                Assert.Equal(1, ((BindingSource)((DataGridViewComboBoxColumn)grid.Columns["chDiscountName"]).DataSource).Count);
            }
        }

        private static DataGridView Tab(Form form, UserControl control, Action initialize, string grid)
        {
            // The control is added to the form and initialized before the form is shown; the grid
            // is then found by name.
            form.Controls.Add(control);
            initialize();
            form.Show();
            return (DataGridView)control.Controls.Find(grid, true).Single();
        }

        [Fact]
        public void ThePartsUnitsCostsAndVendorPartsTabsShowTheRowsOfItemMastersThatAreNotDeleted()
        {
            DataSet ds = PartsData();
            // Each table gets one row for item master 1, which has IsDeleted null and is not
            // treated as deleted.
            ds.Tables["ParadigmPlusParts_Parts"].Rows.Add("DOOR-1", "Door", "EA", "FT");
            ds.Tables["UnitsOfMeasure"].Columns.Add("Status", typeof(bool));
            ds.Tables["UnitsOfMeasure"].Rows.Add(1, "EA", true, false, true);
            ds.Tables["ItemMasterStandardCosting"].Rows.Add(1);
            ds.Tables["VendorPartLocations"].Rows.Add(1, 10, 0);
            using (Form form = new Form())
            using (ParadigmPlusPartsControl parts = new ParadigmPlusPartsControl())
            using (UnitsOfMeasureControl units = new UnitsOfMeasureControl())
            using (StandardCostingControl costs = new StandardCostingControl())
            using (VendorPartLocationsControl vendorParts = new VendorPartLocationsControl())
            {
                DataGridView[] grids =
                {
                    Tab(form, parts, () => parts.Initialize(ds, new BindingSource(), null, false), "dgvParadigmPlusParts"),
                    Tab(form, units, () => units.Initialize(ds, null, null, false), "dgvUnitsOfMeasure"),
                    Tab(form, costs, () => costs.Initialize(ds, null, false), "dgvStandardCosting"),
                    Tab(form, vendorParts, () => vendorParts.Initialize(ds, null, false), "dgvVendorPartLocations")
                };

                // Each of the four grids shows exactly one data row, leaving out the placeholder
                // new row.
                Assert.Equal(new[] { 1, 1, 1, 1 }, grids.Select(grid => grid.Rows.Cast<DataGridViewRow>().Count(row => !row.IsNewRow)));
            }
        }

        [Fact]
        public void ThePartsTabShowsThePartOfAnActiveItemMasterWhoseCodeHoldsAStar()
        {
            DataSet ds = PartsData();
            // Both starting item masters become deleted, so only the new master, whose code holds
            // a star, is active.
            foreach (DataRow master in ds.Tables["ItemMasters"].Rows)
                master["IsDeleted"] = true;
            ds.Tables["ItemMasters"].Rows.Add(3, "2*4 STUD", "Stud", 0, 0, false);
            ds.Tables["ParadigmPlusParts_Parts"].Rows.Add("2*4 STUD", "Stud", "EA", "FT");
            using (Form form = new Form())
            using (ParadigmPlusPartsControl parts = new ParadigmPlusPartsControl())
            {
                DataGridView grid = Tab(form, parts, () => parts.Initialize(ds, new BindingSource(), null, false), "dgvParadigmPlusParts");

                // The part matching the active master's code must be the one row shown.
                Assert.Equal(1, grid.Rows.Cast<DataGridViewRow>().Count(row => !row.IsNewRow));
            }
        }

        [Fact]
        public void AChangedVendorPartNeedsALocationAVendorAndAVendorPartNumber()
        {
            DataSet ds = PartsData();
            ds.Tables["VendorPartLocations"].Columns.Add("VendorPartNumber");
            // Item master 1's row is complete; item master 2's row is missing its vendor part
            // number.
            ds.Tables["VendorPartLocations"].Rows.Add(1, 10, 5, "V-1");
            ds.Tables["VendorPartLocations"].Rows.Add(2, 10, 5, "");
            using (Form form = new Form())
            using (VendorPartLocationsControl vendorParts = new VendorPartLocationsControl())
            {
                Tab(form, vendorParts, () => vendorParts.Initialize(ds, null, false), "dgvVendorPartLocations");
                DataTable errors;

                Assert.False(vendorParts.ValidateData(out errors));
                // Only DOOR-2's row is reported, identified by its item master's code, and the
                // message names all three fields although only one is missing here.
                Assert.Equal("DOOR-2|The following fields are required: location, vendor, and vendor part number. ",
                    errors.Rows.Cast<DataRow>().Select(r => r["Identifier"] + "|" + r["ErrorMessage"]).Single());

                ds.Tables["VendorPartLocations"].Rows[1]["VendorPartNumber"] = "V-2";
                Assert.True(vendorParts.ValidateData(out errors));
            }
        }

        [Fact]
        public void AnAddedVendorPartWithNoItemMasterYetIsReportedInvalid()
        {
            DataSet ds = PartsData();
            ds.Tables["VendorPartLocations"].Columns.Add("VendorPartNumber");
            ds.Tables["VendorPartLocations"].Rows.Add(1, 10, 5, "V-1");
            // The added row has no item master, location 0 and vendor 0.
            ds.Tables["VendorPartLocations"].Rows.Add(null, 0, 0, "");
            using (Form form = new Form())
            using (VendorPartLocationsControl vendorParts = new VendorPartLocationsControl())
            {
                Tab(form, vendorParts, () => vendorParts.Initialize(ds, null, false), "dgvVendorPartLocations");
                DataTable errors;

                Assert.False(vendorParts.ValidateData(out errors));
            }
        }

        [Fact]
        public void APartsAvailableDateAfterItsObsoleteDateIsReportedAsSuch()
        {
            DataSet ds = PartsData();
            DataTable parts = ds.Tables["ParadigmPlusParts_Parts"];
            foreach (string column in new[] { "AvailableDate", "EndMfgDate", "ObsoleteDate" })
                parts.Columns.Add(column, typeof(DateTime));
            DateTime day = new DateTime(2024, 5, 10);
            // The available date is one day after the obsolete date; the end manufacturing date is
            // a day after the available date.
            parts.Rows.Add("DOOR-1", "Door", "EA", "FT", day, day.AddDays(1), day.AddDays(-1));
            using (Form form = new Form())
            using (ParadigmPlusPartsControl control = new ParadigmPlusPartsControl())
            {
                DataGridViewRow row = Tab(form, control, () => control.Initialize(ds, new BindingSource(), null, false), "dgvParadigmPlusParts").Rows[0];
                DataGridViewCell obsolete = row.Cells["chObsoleteDate"], available = row.Cells["chAvailableDate"];
                // Reading FormattedValue runs the grid's formatting for each cell before its
                // ErrorText is checked.
                Assert.NotNull(obsolete.FormattedValue);
                Assert.NotNull(available.FormattedValue);

                // Both cells of the pair carry the same error text.
                Assert.Equal("The available date cannot be after the obsolete date. ", obsolete.ErrorText);
                Assert.Equal("The available date cannot be after the obsolete date. ", available.ErrorText);
            }
        }

        [Fact]
        public void AnItemLocationsServiceLevelThatIsNoNumberIsReportedAsSuch()
        {
            DataSet ds = TrackPointData();
            ds.Tables["ItemMasters"].Columns.Add("IsDeleted", typeof(bool));
            ds.Tables["ItemLocations"].Columns.Add("ServiceLevel");
            // Item location 1/10 gets a service level that is not a number.
            ds.Tables["ItemLocations"].Rows[0]["ServiceLevel"] = "high";
            using (Form form = new Form())
            using (ItemLocationsControl control = new ItemLocationsControl())
            {
                DataGridViewCell level = Tab(form, control, () => control.Initialize(ds, null, false, Config()), "dgvItemLocations").Rows[0].Cells["chServiceLevel"];
                Assert.NotNull(level.FormattedValue);

                // The error text is set on the cell itself.
                Assert.Equal("The service level must be a numeric value greater than or equal to zero", level.ErrorText);
            }
        }

        [Fact]
        public void TheUnitsTabsCopyButtonPutsTheSelectedCellsOnTheClipboard()
        {
            DataSet ds = TrackPointData();
            ds.Tables["ItemMasters"].Columns.Add("IsDeleted", typeof(bool));
            ds.Tables["UnitsOfMeasure"].Columns.Add("Status", typeof(bool));
            ds.Tables["UnitsOfMeasure"].Rows.Add(1, "EA", true, false, true);
            using (Form form = new Form())
            using (UnitsOfMeasureControl units = new UnitsOfMeasureControl { Dock = DockStyle.Fill })
            {
                form.Controls.Add(units);
                units.Initialize(ds, null, null, false);
                form.Show();
                DataGridView grid = (DataGridView)units.Controls.Find("dgvUnitsOfMeasure", true).Single();
                grid.ClearSelection();
                // Only the unit name cell is selected; the clipboard is filled beforehand, so a
                // copy that did nothing would be noticed.
                grid.Rows[0].Cells["chUnitName"].Selected = true;
                Clipboard.SetText("before");

                ((ToolStrip)units.Controls.Find("tsUnits", true).Single()).Items["tsbtnCopyUnitOfMeasure"].PerformClick();

                // The grid's copy (Mono leaves its text empty): its comma-separated form, no longer the text set before.
                Assert.Contains("Csv", Clipboard.GetDataObject().GetFormats());
            }
        }

        [Fact]
        public void TheUnitsTabsPasteButtonPutsOneCopiedValueIntoEverySelectedCellAndABlockBelowTheCurrentCell()
        {
            DataSet ds = TrackPointData();
            ds.Tables["ItemMasters"].Columns.Add("IsDeleted", typeof(bool));
            ds.Tables["UnitsOfMeasure"].Columns.Add("Status", typeof(bool));
            ds.Tables["UnitsOfMeasure"].Columns.Add("ConversionFactor", typeof(decimal));
            foreach (string unit in new[] { "EA", "BOX", "FT" })
                ds.Tables["UnitsOfMeasure"].Rows.Add(1, unit, false, false, true, 1m);
            using (Form form = new Form())
            using (UnitsOfMeasureControl units = new UnitsOfMeasureControl { Dock = DockStyle.Fill })
            {
                DataGridView grid = Tab(form, units, () => units.Initialize(ds, null, new TrackPointMaintenanceDataAccess(null, null, false), false), "dgvUnitsOfMeasure");
                ToolStripItem paste = ((ToolStrip)units.Controls.Find("tsUnits", true).Single()).Items["tsbtnPasteUnitOfMeasure"];
                Func<string, object[]> column = name => ds.Tables["UnitsOfMeasure"].Rows.Cast<DataRow>().Select(r => r[name]).ToArray();
                grid.ClearSelection();
                // Two cells that are not next to each other, rows 0 and 2, are selected, and one
                // value is on the clipboard.
                grid.Rows[0].Cells["chConversionFactor"].Selected = true;
                grid.Rows[2].Cells["chConversionFactor"].Selected = true;
                Clipboard.SetText("12");

                Assert.Null(MessageBoxCloser.Run(paste.PerformClick));

                // Both selected cells get 12, and row 1 is left as it was.
                Assert.Equal(new object[] { 12m, 1m, 12m }, column("ConversionFactor"));

                grid.ClearSelection();
                // With no cell selected, the tab-separated block is pasted from the current cell:
                // each line goes to the next row, starting at row 1, and each tab moves one column
                // right, from the unit name to the factor.
                grid.CurrentCell = grid.Rows[1].Cells["chUnitName"];
                Clipboard.SetText("CASE\t6\r\nPAIR\t2\r\n");

                Assert.Null(MessageBoxCloser.Run(paste.PerformClick));

                Assert.Equal(new object[] { "EA", "CASE", "PAIR" }, column("UnitName"));
                // Row 0 keeps the 12 from the first paste; rows 1 and 2 take the block's factors.
                Assert.Equal(new object[] { 12m, 6m, 2m }, column("ConversionFactor"));
            }
        }

        [Fact]
        public void CheckingAUnitsStockFlagClearsItOnlyOnTheOtherUnitsOfTheSameItemMasterAndFixesItsFactorAtOne()
        {
            DataSet ds = TrackPointData();
            ds.Tables["ItemMasters"].Columns.Add("IsDeleted", typeof(bool));
            ds.Tables["UnitsOfMeasure"].Columns.Add("Status", typeof(bool));
            ds.Tables["UnitsOfMeasure"].Columns.Add("IsStockUOM", typeof(bool));
            ds.Tables["UnitsOfMeasure"].Columns.Add("ConversionFactor", typeof(decimal));
            // Master 1 has EA as its stock unit and BOX with a factor of 12; master 2 has FT as
            // its stock unit.
            ds.Tables["UnitsOfMeasure"].Rows.Add(1, "EA", false, false, true, true, 1m);
            ds.Tables["UnitsOfMeasure"].Rows.Add(1, "BOX", false, false, true, false, 12m);
            ds.Tables["UnitsOfMeasure"].Rows.Add(2, "FT", false, false, true, true, 1m);
            using (Form form = new Form())
            using (UnitsOfMeasureControl units = new UnitsOfMeasureControl { Dock = DockStyle.Fill })
            {
                DataGridView grid = Tab(form, units, () => units.Initialize(ds, null, new TrackPointMaintenanceDataAccess(null, null, false), false), "dgvUnitsOfMeasure");

                grid.Rows[1].Cells["chIsStockUOM"].Value = true;

                // EA is cleared because it belongs to the same master as BOX; FT, which belongs to
                // master 2, stays checked.
                Assert.Equal(new object[] { false, true, true }, ds.Tables["UnitsOfMeasure"].Rows.Cast<DataRow>().Select(r => r["IsStockUOM"]).ToArray());
                // BOX's factor changes from 12 to 1 when it becomes the stock unit.
                Assert.Equal(1m, ds.Tables["UnitsOfMeasure"].Rows[1]["ConversionFactor"]);
            }
        }

        [Fact]
        public void ASavedChangeListReadsBackWithEachItemsChanges()
        {
            InventoryChangeList changes = new InventoryChangeList();
            // Two changes for item "1" and one for item "2".
            changes.Add("1", "Code", "DOOR-1", "DOOR-9");
            changes.Add("1", "Description", "Door", "Steel door");
            changes.Add("2", "Code", "DOOR-2", "DOOR-8");
            XmlDocument doc = new XmlDocument();
            // GetXml gives a string, while LoadXml takes an XmlDocument, so the string is parsed
            // first.
            doc.LoadXml(changes.GetXml());

            InventoryChangeList loaded = new InventoryChangeList();
            loaded.LoadXml(doc);

            // Items come back in the order they were added, and item 1's two changes come back
            // equal.
            Assert.Equal(new[] { "1", "2" }, loaded.Changes.Keys);
            Assert.Equal(changes.Changes["1"].GetListOfChanges(), loaded.Changes["1"].GetListOfChanges());
            Assert.Equal(2, loaded.Changes["1"].GetListOfChanges().Count);
        }
    }
}
