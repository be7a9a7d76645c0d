/*
 * Drives the purchase order editor end to end on an in-memory data access. Editor opens
 * FormEditPurchaseOrder as a new stock order for the given lines, shows it, and finds the embedded
 * PurchaseOrderControlRevised by name. PurchasingData answers each lookup the editor makes with
 * one vendor, one branch, one currency and fixed per-item prices, and its RecordingDataAccess base
 * records writes. The tests read grid rows and text boxes, click toolbar items and buttons, and
 * let MessageBoxCloser answer or capture the dialogs those clicks raise. Each test disposes the
 * editor's parent form at the end.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using TormeVex.Purchasing;
using TormeVex.Scheduling;
using Xunit;
using ZALDETIA.ApplicationObject;
using ZALDETIA.InventoryManager;
using ZALDETIA.User;

namespace ZALDETIA.SchedulerNET.Tests
{
    /// <summary>The purchase order editor in FormEditPurchaseOrder, on data handed in.</summary>
    public class PurchaseOrderEditorTests
    {
        /// <summary>One vendor (3, Acme) and one branch (4, Main) for every part, at the vendor's price; each part sold by the each.</summary>
        private class PurchasingData : RecordingDataAccess
        {
            /// <summary>
            /// Public so a test can clear it to leave the parts without a vendor; GetVendors hands
            /// out a new list made by ToList, so the editor never holds this one.
            /// </summary>
            public List<POVendor> Vendors = new List<POVendor> { new POVendor { VendorID = 3, Name = "Acme" } };
            public override List<POVendor> GetVendors(int ItemMasterID, int BranchID) { return Vendors.ToList(); }
            public override List<POBranch> GetBranches(int ItemMasterID) { return new List<POBranch> { new POBranch { BranchID = 4, ParentBranchID = 4, Name = "Main" } }; }
            /// <summary>
            /// Sets currency 1 as the default through the ref argument and offers it as the only
            /// currency.
            /// </summary>
            public override Dictionary<int, string> GetCurrencies(ref int DefaultCurrencyID, bool IncludeSoftDeleted) { DefaultCurrencyID = 1; return new Dictionary<int, string> { { 1, "USD" } }; }
            public override List<POShipMethod> GetAllPOShipMethod() { return new List<POShipMethod>(); }
            public override List<FreeOnBoard> GetAllFreeOnBoard(bool ShowEmpty) { return new List<FreeOnBoard>(); }
            public override List<POApprovalTier> GetPOApprovalTierForUser(Guid? UserID) { return new List<POApprovalTier>(); }
            /// <summary>
            /// Whatever the item, the only unit offered is EA with factor 1.
            /// </summary>
            public override Dictionary<string, double> GetUnitOfMeasureConversionFactors(int ItemMasterID, string PurchaseUoM, double ConversionFactor) { return new Dictionary<string, double> { { "EA", 1 } }; }
            /// <summary>The vendor's price of each item.</summary>
            public Dictionary<int, double> Prices = new Dictionary<int, double> { { 11, 5 }, { 12, 10 }, { 13, 7.5 } };
            /// <summary>
            /// The cost comes from Prices, so an item without an entry throws KeyNotFoundException;
            /// items 11, 12 and 13 cost 5, 10 and 7.5.
            /// </summary>
            public override VendorPart GetVendorPartLocation(int ItemMasterID, int BranchID, int VendorID)
            {
                return new VendorPart { ItemID = ItemMasterID, VendorID = VendorID, BranchID = BranchID, VendorPartNumber = "V" + ItemMasterID, Cost = Prices[ItemMasterID], BaseCostPartInstruction = null, BaseCostUnitConversionFactor = 1 };
            }
            public override TormeVex.Inventory.Vendor GetVendorInv(int VendorID) { return new TormeVex.Inventory.Vendor { ID = VendorID, Name = "Acme" }; }
            public override string GetGLAccountNumber(int ItemMasterID, string BranchName) { return "5000"; }
            public override List<POVariance> GetVariance(int PurchaseOrderID) { return new List<POVariance>(); }
            /// <summary>
            /// Names vendor 3 as the default, the same vendor GetVendors offers.
            /// </summary>
            public override ItemLocation GetItemLocationWithParentBranch(int ItemMasterID, int LocationID) { return new ItemLocation { DefaultVendorID = 3 }; }
        }

        /// <summary>
        /// The cost passed is 0 in every test here, so the subtotals asserted below can only come
        /// from the vendor prices.
        /// </summary>
        private static PurchasedPartsGroup Line(int item, double quantity, double cost)
        {
            PurchasedPartsGroup line = new PurchasedPartsGroup { ItemMasterID = item, PartCode = "P" + item, Description = "Part " + item, Quantity = quantity, BaseCost = cost, PurchaseUoM = "EA", IsNew = true };
            line.PurchasedParts.Add(new PurchasedPart { ItemMasterID = item, PartNumber = "P" + item, Quantity = quantity });
            return line;
        }

        private static PurchasingData Data()
        {
            PurchasingData data = new PurchasingData();
            // Gives the data access a scheduler configuration before any form is built on it.
            data.Initialize("", "", "", Guid.Empty, RecordingDataAccess.Configured("").SchedulerConfiguration, null, "");
            return data;
        }

        /// <summary>As FormScheduler's DisplayPurchaseOrder handler opens it: a new stock order for the lines handed in.</summary>
        private static PurchaseOrderControlRevised Editor(PurchasingData data, List<PurchasedPartsGroup> lines)
        {
            clsApplicationObject app = new clsApplicationObject { User = new clsUser { UserName = "buyer", UserID = Guid.NewGuid() } };
            FormEditPurchaseOrder form = new FormEditPurchaseOrder(null, app, data);
            // The vendor and branch names passed here are the ones the add-part handler later
            // receives.
            form.Initialize(0, true, false, "Acme", "Main", lines, new ArrayList());
            // Showing the form raises its load, so load-time work has run before the tests read
            // the editor.
            form.Show();
            return Find<PurchaseOrderControlRevised>(form, "purchaseOrderControlRevised1");
        }

        private static T Find<T>(Control control, string name) where T : Control
        {
            // Searches all nested children; if no control has that name, indexing the empty array
            // throws and the test fails.
            return (T)control.Controls.Find(name, true)[0];
        }

        [Fact]
        public void LinesHandedInAreShownWithTheirTotalAndAnAddedPartJoinsThem()
        {
            PurchasingData data = Data();
            // Two of item 11 at 5 plus three of item 12 at 10 gives 10 + 30 = 40.
            PurchaseOrderControlRevised editor = Editor(data, new List<PurchasedPartsGroup> { Line(11, 2, 0), Line(12, 3, 0) });
            DataGridView parts = Find<DataGridView>(editor, "dgvParts");

            Assert.Equal(new[] { "P11", "P12" }, parts.Rows.Cast<DataGridViewRow>().Select(r => Convert.ToString(r.Cells["chPartNumber"].Value)));
            Assert.Equal("$40.00", Find<TextBox>(editor, "txtSubtotal").Text);

            // Beside the form's own handler: the request recorded and a pick handed back, as the part search's OK does.
            List<string> asked = new List<string>();
            editor.AddPurchasedPart += (vendor, branch, isStock, vendorID, vendors) =>
            {
                // The four values are joined with spaces, so the expected text below reads vendor,
                // branch, stock flag and vendor ID in that order.
                asked.Add(vendor + " " + branch + " " + isStock + " " + vendorID);
                // One unit of item 13, which adds 7.50 at the vendor price.
                editor.AddPurchasedPartGroups(new List<PurchasedPartsGroup> { Line(13, 1, 0) }, PurchaseOrderType.Stock);
            };
            // The form's own part search opens first; cancelled, it adds nothing.
            Assert.Equal(new[] { "Search Items" }, MessageBoxCloser.Answer(((ToolStripDropDownButton)Find<ToolStrip>(editor, "toolBarPart").Items["tlbAdd"]).DropDownItems["tspStock"].PerformClick, dialog => DialogResult.Cancel));

            // The handler ran once and received the form's vendor and branch, stock true and
            // vendor ID 3.
            Assert.Equal(new[] { "Acme Main True 3" }, asked);
            Assert.Equal(3, parts.Rows.Count);
            // The earlier 40.00 plus 1 × 7.50 gives 47.50.
            Assert.Equal("$47.50", Find<TextBox>(editor, "txtSubtotal").Text);
            Assert.Equal(3, editor.PurchaseOrder.VendorID);
            // The editor lives on a shown form, so the form is disposed here.
            editor.ParentForm.Dispose();
        }

        [Fact]
        public void ASaveWithNoVendorForTheLinesIsRefusedWithTheCodesMessage()
        {
            PurchasingData data = Data();
            // With the list empty, GetVendors returns no vendor for any item.
            data.Vendors.Clear();
            // Declared outside the lambda so the editor that is built while MessageBoxCloser
            // captures the opening message can be used afterwards.
            PurchaseOrderControlRevised editor = null;
            Assert.Equal("There is no common vendor for the parts. The purchase order cannot be created.",
                MessageBoxCloser.Run(() => editor = Editor(data, new List<PurchasedPartsGroup> { Line(11, 2, 0) })));

            // After that message the editor reports that it has no vendors.
            Assert.False(editor.HasVendors());
            Assert.Equal("Vendor is not selected", MessageBoxCloser.Run(Find<Button>(editor, "btnSave").PerformClick));
            // The refused save must not reach the data access: no recorded write starts with
            // SavePurchaseOrder.
            Assert.DoesNotContain(data.Writes, w => w.StartsWith("SavePurchaseOrder"));
            editor.ParentForm.Dispose();
        }
    }
}
