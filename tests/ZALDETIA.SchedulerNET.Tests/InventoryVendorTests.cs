/*
 * Drives the inventory manager's vendor set-up screen against VendorData, an in-memory data
 * access. VendorData keeps vendors, vendor parts, item locations and landed-cost templates in
 * memory. It records each vendor, part and default-vendor write in Writes and each template update
 * in Templates, and the tests compare these in order. Each test gets a fresh instance, so the
 * constructor builds a new configuration, user, data and window with the set-up screen listing
 * vendor 7, and Dispose tears them down. Helpers find controls by name, press private toolbar
 * buttons and run the vendor part dialog.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using TormeVex.Inventory;
using TormeVex.Security;
using ZALDETIA.ApplicationObject;
using ZALDETIA.InventoryManager;
using ZALDETIA.ItemMasterControl;
using ZALDETIA.User;
using ZALDETIA.VendorControl;
using Xunit;

namespace ZALDETIA.SchedulerNET.Tests
{
    /// <summary>Stands in for the scheduler database's vendor calls: keeps the vendors, parts and item locations the code reads and writes.</summary>
    public class VendorData : BaseDataAccess
    {
        /// <summary>
        /// Vendors are keyed by ID; GetVendorInv throws for an ID not in the dictionary.
        /// </summary>
        public Dictionary<int, TormeVex.Inventory.Vendor> Vendors = new Dictionary<int, TormeVex.Inventory.Vendor>();
        public List<VendorPart> Parts = new List<VendorPart>();
        public List<ItemLocation> Locations = new List<ItemLocation>();
        /// <summary>
        /// Writes lists each vendor, vendor part and default-vendor change in the order made;
        /// template updates go to Templates instead.
        /// </summary>
        public List<string> Writes = new List<string>();

        public override TormeVex.Inventory.Vendor GetVendorInv(int VendorID) { return Vendors[VendorID].Clone(); }

        public override int SaveVendor(TormeVex.Inventory.Vendor Vendor)
        {
            // ID 0 marks a new vendor, which takes one more than the highest stored ID.
            // DefaultIfEmpty(0) makes the first vendor 1, and with vendor 7 stored the next is 8.
            if (Vendor.ID == 0)
                Vendor.ID = Vendors.Keys.DefaultIfEmpty(0).Max() + 1;
            Vendors[Vendor.ID] = Vendor.Clone();
            Writes.Add("vendor " + Vendor.ID + " " + Vendor.Name);
            return Vendor.ID;
        }

        public override List<VendorTermsLimitedInfo> GetAllVendorTermsComboBox()
        {
            return new List<VendorTermsLimitedInfo> { new VendorTermsLimitedInfo { VendorTermsID = 1, VendorTermsCode = "NET30" } };
        }

        public override VendorPartList GetVendorPartLocationsForVendor(int VendorID)
        {
            VendorPartList parts = new VendorPartList();
            parts.AddRange(Parts.Where(p => p.VendorID == VendorID));
            return parts;
        }

        public override VendorPartList GetVendorPartLocationsForItemAndVendor(int ItemID, int VendorID)
        {
            VendorPartList parts = new VendorPartList();
            parts.AddRange(Parts.Where(p => p.VendorID == VendorID && p.ItemID == ItemID));
            return parts;
        }

        public override void SaveVendorPartLocation(VendorPart Part)
        {
            // Saving appends and never replaces a matching entry; the edit test expects the screen
            // to delete the old entries first.
            Parts.Add(Part.Clone());
            Writes.Add("part " + Part.VendorPartNumber + " of item " + Part.ItemID + " at " + Part.BranchID);
        }

        public override void DeleteVendorPartLocation(VendorPart Part)
        {
            // Parts match on vendor, item and branch, so every entry of that part at that branch
            // is removed, whatever its part number.
            Parts.RemoveAll(p => p.VendorID == Part.VendorID && p.ItemID == Part.ItemID && p.BranchID == Part.BranchID);
            Writes.Add("delete part of item " + Part.ItemID + " at " + Part.BranchID);
        }

        public override List<string> GetIntegrationGroups() { return new List<string>(); }

        public override List<POShipMethod> GetAllPOShipMethod() { return new List<POShipMethod>(); }

        public override List<FreeOnBoard> GetAllFreeOnBoard() { return new List<FreeOnBoard>(); }

        public List<SchedulerActiveReport> Reports = new List<SchedulerActiveReport>();

        public override ArrayList GetAllScheduleActiveReports(bool WithDefinition, clsUser User, SchedulerActiveReportTypes Type) { return new ArrayList(Reports); }

        public override ArrayList GetAllInventoryItemGroupsTreeView() { return new ArrayList(); }

        /// <summary>
        /// Only the code HINGE is known, as item 42; any other code gives 0, which the refusal test
        /// uses with NOSUCH.
        /// </summary>
        public override int GetInventoryItemIDByCode(string Code) { return Code == "HINGE" ? 42 : 0; }

        /// <summary>
        /// Every ID gets an item coded HINGE.
        /// </summary>
        public override InventoryItem GetInventoryItem(int ItemMasterID) { return new InventoryItem { ItemID = ItemMasterID, Code = "HINGE" }; }

        public override ItemLocationList GetItemLocation(int ItemMasterID)
        {
            ItemLocationList locations = new ItemLocationList();
            locations.AddRange(Locations.Where(l => l.ItemMasterID == ItemMasterID));
            return locations;
        }

        /// <summary>
        /// LandedCostTemplates is the vendor set-up's template table, filled by the constructor;
        /// Templates records each template assignment as text.
        /// </summary>
        public DataTable LandedCostTemplates = new DataTable();
        public List<string> Templates = new List<string>();

        public override DataTable GetLandedCostTemplatesForVendorSetup(int VendorID) { return LandedCostTemplates; }

        public override void UpdateVendorsToLandedCostTemplates(int VendorID, string TemplateIDs) { Templates.Add("vendor " + VendorID + ": " + TemplateIDs); }

        public override void UpdateVendorPartLocationsToLandedCostTemplates(int VendorID, int ItemID, int BranchID, string TemplateIDs)
        {
            Templates.Add("item " + ItemID + " at " + BranchID + ": " + TemplateIDs);
        }

        public override void SaveItemLocationDefaultVendor(ItemLocation Location)
        {
            Writes.Add("default vendor of item " + Location.ItemMasterID + " at " + Location.BranchID + " is " + Location.DefaultVendorID);
        }
    }

    /// <summary>The inventory manager's vendor set-up (SetupVendor and AddEditVendor), as its screen opens it.</summary>
    public class InventoryVendorTests : IDisposable
    {
        /// <summary>
        /// Each instance gets its own folder, so one test's encrypted configuration never meets
        /// another's.
        /// </summary>
        private readonly string m_sFolder = Path.Combine(Path.GetTempPath(), "scheduler-vendors-" + Guid.NewGuid().ToString("N"));
        private readonly VendorData m_oData = new VendorData();
        private readonly SetupVendor m_oSetup;
        private readonly ZALDETIA.VendorControl.VendorControl m_oVendors;
        private readonly Form m_oWindow = new Form();

        public InventoryVendorTests()
        {
            Directory.CreateDirectory(m_sFolder);
            // The encrypted scheduler configuration with LandedCosts set is written before
            // SchedulerConfiguration is built from the folder.
            new Encryption().Encrypt("<scheduler><config LandedCosts=\"true\" /></scheduler>", Path.Combine(m_sFolder, "scheduler.config.enc"));
            SchedulerConfiguration config = new SchedulerConfiguration(m_sFolder, "");
            // The user is granted TPVendorAdd and TPVendorEdit.
            clsUser user = new clsUser { UserName = "buyer", UserID = Guid.NewGuid(),
                SecurityXML = "<ZALDETIASecurity><TPVendorAdd Value=\"1\" /><TPVendorEdit Value=\"1\" /></ZALDETIASecurity>" };
            m_oData.Initialize("", "", "", Guid.Empty, config, user, "");
            // Column types follow the name: ID columns are int, Use and Always columns are bool,
            // and the rest are strings.
            foreach (string column in new[] { "LandedCostTemplateID", "Name", "Description", "UseForVendor", "AlwaysApply" })
                m_oData.LandedCostTemplates.Columns.Add(column, column.EndsWith("ID") ? typeof(int) : column.StartsWith("Use") || column.StartsWith("Always") ? typeof(bool) : typeof(string));
            // Freight is marked for vendor use and Handling as always applied; Duty is neither.
            m_oData.LandedCostTemplates.Rows.Add(5, "Freight", "", true, false);
            m_oData.LandedCostTemplates.Rows.Add(6, "Duty", "", false, false);
            m_oData.LandedCostTemplates.Rows.Add(9, "Handling", "", false, true);
            m_oData.Vendors[7] = new TormeVex.Inventory.Vendor { ID = 7, Name = "Acme", City = "Dayton" };
            m_oSetup = new SetupVendor(new clsApplicationObject { User = user }, config, m_oData);
            // The list starts with the single vendor 7.
            m_oSetup.InitializeAll(new List<VendorLimitedInfo> { new VendorLimitedInfo { ID = 7, Name = "Acme" } });
            // The set-up's first child control is taken to be the vendor list the tests drive.
            m_oVendors = (ZALDETIA.VendorControl.VendorControl)m_oSetup.Controls[0];
            m_oWindow.Controls.Add(m_oSetup);
            // The window is shown so the controls' handles exist before a test works with them.
            m_oWindow.Show();
        }

        public void Dispose()
        {
            // The window is disposed before the folder is deleted; xUnit calls Dispose after every
            // test.
            m_oWindow.Dispose();
            Directory.Delete(m_sFolder, true);
        }

        private static T Find<T>(Control Parent, string Name) where T : Control
        {
            // Single throws unless exactly one control in the tree has the name, so a missing or
            // duplicated control fails the test.
            return (T)Parent.Controls.Find(Name, true).Single();
        }

        /// <summary>
        /// Buttons are private fields of their owner, so the field named Button is read by
        /// reflection and clicked.
        /// </summary>
        private static void Click(object Owner, string Button)
        {
            ((ToolStripItem)Owner.GetType().GetField(Button, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(Owner)).PerformClick();
        }

        private AddEditVendor OpenVendor(int ID)
        {
            // Selecting the vendor opens its editor as a tab page, and the page's control is the
            // AddEditVendor.
            m_oVendors.SelectItem(ID);
            return (AddEditVendor)m_oVendors.SelectedTabPageControl();
        }

        [Fact]
        public void AVendorOpenedFromTheListIsSavedWithItsEditsAndRenamedInTheList()
        {
            AddEditVendor editor = OpenVendor(7);
            Assert.Equal("Acme", Find<TextBox>(editor, "txtName").Text);
            Assert.Equal("Dayton", Find<TextBox>(editor, "txtCity").Text);

            Find<TextBox>(editor, "txtName").Text = "Acme Supply";
            Find<TextBox>(editor, "txtMaxPOTotalCost").Text = "1500";
            Click(editor, "tsbtnSave");

            // Only the name and cost were changed; the city read back shows the rest of the vendor
            // survives the save.
            TormeVex.Inventory.Vendor saved = m_oData.Vendors[7];
            Assert.Equal(new[] { "vendor 7 Acme Supply" }, m_oData.Writes);
            Assert.Equal("Dayton", saved.City);
            Assert.Equal(1500m, saved.MaxTotalPOCost);
            Assert.Equal("Acme Supply", m_oVendors.SelectedTabPageText);
        }

        [Fact]
        public void AVendorWithoutANameOrWithACostThatIsNoNumberIsNotSavedAndABlankCostMeansNoLimit()
        {
            AddEditVendor editor = OpenVendor(7);
            // A name of only a space counts as no name.
            Find<TextBox>(editor, "txtName").Text = " ";
            Click(editor, "tsbtnSave");
            Find<TextBox>(editor, "txtName").Text = "Acme";
            Find<TextBox>(editor, "txtMaxPOTotalCost").Text = "lots";
            Click(editor, "tsbtnSave");
            // Neither the blank name nor the cost "lots" led to a save.
            Assert.Empty(m_oData.Writes);

            Find<TextBox>(editor, "txtMaxPOTotalCost").Text = "";
            Click(editor, "tsbtnSave");
            // A blank cost saves with no limit, stored as decimal.MaxValue.
            Assert.Equal(decimal.MaxValue, m_oData.Vendors[7].MaxTotalPOCost);
        }

        [Fact]
        public void TheReportOfAVendorsAutomaticPurchaseOrdersIsShownAndTheOneChosenIsSaved()
        {
            // Report IDs are strings while the vendor stores an int; 12 must still be matched to
            // the first report.
            m_oData.Reports.Add(new SchedulerActiveReport { ID = "12", Name = "Intercompany PO" });
            m_oData.Reports.Add(new SchedulerActiveReport { ID = "15", Name = "Intercompany PO by line" });
            m_oData.Vendors[7].AutoPTOPurchaseOrderReportID = 12;
            AddEditVendor editor = OpenVendor(7);
            ComboBox reports = Find<ComboBox>(editor, "cboAutoPTOPurchaseOrdersReport");
            Assert.Equal("Intercompany PO", reports.Text);

            // Index 2 is the second report, so one entry comes before the reports in the list.
            reports.SelectedIndex = 2;
            Click(editor, "tsbtnSave");
            Assert.Equal(15, m_oData.Vendors[7].AutoPTOPurchaseOrderReportID);
        }

        [Fact]
        public void ANewVendorTakesTheIDItIsSavedUnderAndJoinsTheList()
        {
            ((MenuItem)typeof(ZALDETIA.BaseControls.BaseControl).GetField("miNew", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(m_oVendors)).PerformClick();
            // The blank vendor tab opened by miNew, a private MenuItem of BaseControl clicked by
            // reflection above.
            AddEditVendor editor = (AddEditVendor)m_oVendors.SelectedTabPageControl();
            Find<TextBox>(editor, "txtName").Text = "Bolt Co";
            Click(editor, "tsbtnSave");

            // The new vendor takes ID 8, one past stored vendor 7, and the editor's ModifiedVendor
            // carries it.
            Assert.Equal(new[] { "vendor 8 Bolt Co" }, m_oData.Writes);
            Assert.Equal(8, editor.ModifiedVendor.ID);
            // The new name must appear among the children of the tree's first node.
            TreeView tree = m_oVendors.Controls.Find("tvLeft", true).OfType<TreeView>().Single();
            Assert.Contains("Bolt Co", tree.Nodes[0].Nodes.Cast<TreeNode>().Select(n => n.Text));
        }

        [Fact]
        public void ClosingANewVendorWithATypedNameAsksToSaveIt()
        {
            ((MenuItem)typeof(ZALDETIA.BaseControls.BaseControl).GetField("miNew", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(m_oVendors)).PerformClick();
            AddEditVendor editor = (AddEditVendor)m_oVendors.SelectedTabPageControl();
            Find<TextBox>(editor, "txtName").Text = "Bolt Co";

            // Answering No to the one prompt must close the tab without saving.
            List<string> asked = MessageBoxCloser.Answer(() => Click(editor, "tsbtnClose"), dialog => DialogResult.No);

            Assert.Equal(new[] { "Do you want to save the changes you have made?" }, asked);
            Assert.Empty(m_oData.Writes);
        }

        /// <summary>Runs Act, filling the vendor part dialog it opens with Fill and pressing OK; returns whether the dialog closed with OK.</summary>
        private static bool WithPartDialog(Action Act, Action<AddEditVendorPart> Fill)
        {
            // accepted is set inside the dialog callback; when OK is refused the callback answers
            // Cancel for the dialog instead.
            bool accepted = false;
            MessageBoxCloser.Answer(Act, dialog =>
            {
                AddEditVendorPart part = (AddEditVendorPart)dialog;
                Fill(part);
                Find<Button>(part, "btnOK").PerformClick();
                accepted = part.DialogResult == DialogResult.OK;
                return accepted ? DialogResult.OK : DialogResult.Cancel;
            });
            return accepted;
        }

        [Fact]
        public void AVendorPartAddedForAnItemIsSavedAtTheChosenLocationWithItsTemplatesAndMadeItsDefaultVendor()
        {
            // Item 42 has one location, Main at branch 3, so that is where the part is saved.
            m_oData.Locations.Add(new ItemLocation { ItemMasterID = 42, BranchID = 3, Branch = "Main" });
            AddEditVendor editor = OpenVendor(7);

            bool accepted = WithPartDialog(() => Click(editor, "tsbtnVendorPartAdd"), part =>
            {
                Find<TextBox>(part, "txtItemCode").Text = "HINGE";
                Find<TextBox>(part, "txtPartNumber").Text = "AC-100";
                Find<TextBox>(part, "txtCost").Text = "2.5";
                Find<CheckBox>(part, "chkDefault").Checked = true;
                CheckedListBox templates = Find<CheckedListBox>(part, "lstLandedCosts");
                // Handling, which always applies, is not listed; ticking Duty alone yields 5,6, so
                // Freight comes ticked.
                Assert.Equal(new[] { "Freight", "Duty" }, templates.Items.Cast<object>().Select(t => t.ToString()));
                templates.SetItemChecked(1, true);
            });

            Assert.True(accepted);
            Assert.Equal(new[] { "item 42 at 3: 5,6" }, m_oData.Templates);
            // The part is saved before the vendor becomes the default at that location.
            Assert.Equal(new[] { "part AC-100 of item 42 at 3", "default vendor of item 42 at 3 is 7" }, m_oData.Writes);
            Assert.Equal(2.5, m_oData.Parts.Single().Cost);
            Assert.Equal("AC-100", Find<ListView>(editor, "lvVendorParts").Items[0].Text);
        }

        [Fact]
        public void AVendorPartIsSavedAtTheLocationChosenAfterTheItemCodeIsLeft()
        {
            m_oData.Locations.Add(new ItemLocation { ItemMasterID = 42, BranchID = 3, Branch = "Main" });
            m_oData.Locations.Add(new ItemLocation { ItemMasterID = 42, BranchID = 4, Branch = "North" });
            AddEditVendor editor = OpenVendor(7);

            Assert.True(WithPartDialog(() => Click(editor, "tsbtnVendorPartAdd"), part =>
            {
                TextBox code = Find<TextBox>(part, "txtItemCode");
                code.Text = "HINGE";
                // OnLeave is raised by reflection because focus never moves in the test; leaving
                // the item code is what loads the item's two locations, and index 1 is then North,
                // branch 4.
                typeof(Control).GetMethod("OnLeave", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(code, new object[] { EventArgs.Empty });
                Find<ComboBox>(part, "cboLocation").SelectedIndex = 1;
                Find<TextBox>(part, "txtPartNumber").Text = "AC-100";
                Find<TextBox>(part, "txtCost").Text = "2.5";
            }));

            Assert.Equal(new[] { "part AC-100 of item 42 at 4" }, m_oData.Writes);
        }

        [Fact]
        public void TheVendorPartDialogRefusesAnItemCodeNoItemHasAndAPartWithoutANumber()
        {
            AddEditVendor editor = OpenVendor(7);
            Assert.False(WithPartDialog(() => Click(editor, "tsbtnVendorPartAdd"), part =>
            {
                // NOSUCH maps to item 0 and is refused even with a part number.
                Find<TextBox>(part, "txtItemCode").Text = "NOSUCH";
                Find<TextBox>(part, "txtPartNumber").Text = "AC-100";
            }));
            m_oData.Locations.Add(new ItemLocation { ItemMasterID = 42, BranchID = 3, Branch = "Main" });
            // HINGE now has a location, but without a part number the dialog is refused again.
            Assert.False(WithPartDialog(() => Click(editor, "tsbtnVendorPartAdd"), part => Find<TextBox>(part, "txtItemCode").Text = "HINGE"));
            Assert.Empty(m_oData.Writes);
        }

        [Fact]
        public void EditingAnAllLocationsPartReplacesItAtEveryLocationAndMovesTheDefaultVendorToAll()
        {
            m_oData.Locations.Add(new ItemLocation { ItemMasterID = 42, BranchID = 3, Branch = "Main", DefaultVendorID = 9 });
            m_oData.Locations.Add(new ItemLocation { ItemMasterID = 42, BranchID = 4, Branch = "North", DefaultVendorID = 9 });
            m_oData.Parts.Add(new VendorPart { VendorID = 7, VendorName = "Acme", ItemID = 42, BranchID = 3, Branch = "Main", VendorPartNumber = "AC-1" });
            m_oData.Parts.Add(new VendorPart { VendorID = 7, VendorName = "Acme", ItemID = 42, BranchID = 4, Branch = "North", VendorPartNumber = "AC-1" });
            AddEditVendor editor = OpenVendor(7);
            ListView parts = Find<ListView>(editor, "lvVendorParts");
            // The first list entry is selected for editing.
            parts.Items[0].Selected = true;

            Assert.True(WithPartDialog(() => Click(editor, "tsbtnVendorPartEdit"), part =>
            {
                Find<TextBox>(part, "txtPartNumber").Text = "AC-2";
                Find<CheckBox>(part, "chkAllLocations").Checked = true;
                Find<CheckBox>(part, "chkDefault").Checked = true;
            }));

            // Both old entries are deleted first, then one AC-2 entry is saved at branch 3, and
            // then vendor 7 replaces vendor 9 as default at both locations.
            Assert.Equal(new[] { "delete part of item 42 at 3", "delete part of item 42 at 4", "part AC-2 of item 42 at 3",
                "default vendor of item 42 at 3 is 7", "default vendor of item 42 at 4 is 7" }, m_oData.Writes);
        }
    }
}
