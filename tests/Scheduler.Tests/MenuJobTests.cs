/*
 * Adds ScreenData overrides that record calls as strings in Writes. It then tests screens from the
 * main window: landed cost templates, edit shipment, three scans' undo menus, invoice printing and
 * saving, and trailer editing. Tests load in-memory items, procedure tables, sales orders,
 * invoices and trucks, drive controls by name, answer dialogs through MessageBoxCloser.Answer, and
 * compare Writes or the dialogs shown. ClickUndo reaches a scan's private undo menu by reflection.
 * InvoicesOfOneSalesOrder prepares an invoiced sales order and searches for it before the invoice
 * tests use the toolbar.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using TormeVex.Scheduling;
using Xunit;

namespace ZALDETIA.SchedulerNET.Tests
{
    public partial class ScreenData
    {
        /// <summary>
        /// Finds the item in Items by ItemID; SingleOrDefault gives null when none matches and
        /// throws when two share the ID.
        /// </summary>
        public override InventoryManager.InventoryItem GetInventoryItem(int ItemMasterID)
        {
            return Items.SingleOrDefault(i => i.ItemID == ItemMasterID);
        }

        /// <summary>
        /// Records the request by its text, which the undo test expects as INT55: 3 GL-100, and
        /// reports success without setting Message.
        /// </summary>
        public override bool UndoScanInventoryRequest(BarCoding.InventoryRequestStackInfo Request, ref string Message)
        {
            Writes.Add("undo " + Request);
            return true;
        }

        /// <summary>
        /// Records the invoice number by casting to Invoice, so another IPrintableInvoice type
        /// would throw here; the connection is not used.
        /// </summary>
        public override void SetInvoiceAsPrinted(TormeVex.Invoicing.IPrintableInvoice Invoice, System.Data.SqlClient.SqlConnection Connection = null)
        {
            Writes.Add("printed " + ((TormeVex.Invoicing.Invoice)Invoice).InvoiceNumber);
        }

        public override void DeleteReturnedUnitInfo(int ReturnedUnitID)
        {
            Writes.Add("delete return " + ReturnedUnitID);
        }
    }

    /// <summary>The main window's jobs the other files leave: Landed Cost Templates, Edit Shipment, the scans' Undo, the invoice's Save and Print, the trailers' Edit.</summary>
    public partial class ScreenTests
    {
        /// <summary>
        /// Reads the form's private mnuUndo field and picks the one item whose text is entry. It
        /// then raises ToolStrip's protected OnItemClicked with that item, as a click on the entry
        /// would. Single throws if no item, or several, carry that text.
        /// </summary>
        private static void ClickUndo(Form scan, string entry)
        {
            ContextMenuStrip undo = (ContextMenuStrip)scan.GetType().GetField("mnuUndo", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(scan);
            typeof(ToolStrip).GetMethod("OnItemClicked", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(undo,
                new object[] { new ToolStripItemClickedEventArgs(undo.Items.Cast<ToolStripItem>().Single(i => i.Text == entry)) });
        }

        [Fact]
        public void TheLandedCostTemplatesShowWhyTheyCannotLoadInTheErrorDialog()
        {
            string error = null;
            List<string> dialogs = MessageBoxCloser.Answer(() =>
            {
                // Disposing at once and pumping messages lets an error raised after the open
                // surface as a dialog while Answer is still watching.
                m_oWindow.OpenScreen("Purchasing/Landed Cost Templates").Dispose();
                Application.DoEvents();
            }, dialog =>
            {
                // Keeps the first text found; later dialogs may have no textError box, hence
                // FirstOrDefault and the null-conditional.
                error = error ?? dialog.Controls.Find("textError", true).FirstOrDefault()?.Text;
                // A ThreadExceptionDialog answered Ignore lets the application go on instead of
                // quitting; any other dialog is cancelled.
                return dialog is ThreadExceptionDialog ? DialogResult.Ignore : DialogResult.Cancel;
            });

            Assert.Equal(new[] { "Error" }, dialogs);
            Assert.Contains("ConnectionString", error);
            // The screen then opens with no templates: the main window stays, and opens the next screen.
            Assert.False(m_oWindow.IsDisposed);
            using (Form queue = (Form)m_oWindow.OpenScreen("Schedules/Monitor Complete Queue"))
                Assert.True(queue.Visible);
        }

        [Fact]
        public void EditShipmentOpensTheCheckedShipmentWithItsGroupsAndSavesItUnderItsOwnName()
        {
            // GetShipmentsByIDs answers with one shipment, ID 8 and number 12, named North route;
            // the next table gives it one group, 5001, at drop 1 with quantity 2.
            DataTable shipments = ScreenData.Table("ID", "ShipmentNumber", "Name", "LastUpdated", "TrailerType", "TrailerCapacity");
            shipments.Rows.Add(8, 12, "North route", new DateTime(2026, 3, 2), "Flatbed", 40);
            m_oData.Procedures["GetShipmentsByIDs"] = shipments;
            DataTable groups = ScreenData.Table("ID", "WorkOrderGroupNumber", "DropNumber", "Quantity");
            groups.Rows.Add("6f0c2a8e-3b1d-4e57-9a2c-1d4b7e9f0a31", "5001", 1, 2);
            m_oData.Procedures["GetWorkOrderGroupsForShipment"] = groups;

            Form form = null;
            MessageBoxCloser.Answer(() => form = (Form)m_oWindow.OpenScreen("Shipping/Edit Shipment"), dialog =>
            {
                // The shipment chooser gets its first entry checked before OK, so the editor opens
                // shipment 8.
                Find<CheckedListBox>(dialog, "clbShipments").SetItemChecked(0, true);
                return DialogResult.OK;
            });
            using (form)
            {
                // The title carries the shipment number 12, not the ID 8.
                Assert.Equal("Edit Shipment 12", form.Text);
                Assert.Equal("North route", Find<TextBox>(form, "txtShipmentName").Text);
                Assert.Equal(new[] { "5001" }, Find<ListView>(form, "lvWorkOrderGroups").Items.Cast<ListViewItem>().Select(i => i.Text));
                Find<Button>(form, "btnSave").PerformClick();
            }
            Assert.Equal(new[] { "save shipment North route: 5001 drop 1 qty 2 windows 0 by " }, m_oData.Writes);
        }

        [Fact]
        public void UndoingAnInventoryAdjustmentPutsTheQuantityBack()
        {
            // Item 31, code GL-100, has 10 on hand at branch 2.
            m_oData.Items.Add(new InventoryManager.InventoryItem { ItemID = 31, Code = "GL-100", Description = "Clear glass",
                ItemLocations = new InventoryManager.ItemLocationList { new InventoryManager.ItemLocation { ItemMasterID = 31, BranchID = 2, Branch = "Main", QuantityOnHand = 10 } } });

            using (Form adjustment = (Form)m_oWindow.OpenScreen("Bar Coding/Inventory Adjustment"))
            {
                Find<ComboBox>(adjustment, "cboLocation").SelectedIndex = 1;
                Find<ComboBox>(adjustment, "cboDirection").SelectedItem = InventoryManager.QuantityAdjustmentDirection.Subtract;
                // GL-100|4 scans the code with quantity 4.
                Scan(adjustment, "GL-100|4");
                List<string> said = MessageBoxCloser.Answer(() => ClickUndo(adjustment, "GL-100"), dialog => DialogResult.OK);

                Assert.Equal(new[] { "The scan for part GL-100 has been undone." }, said);
            }
            // Subtract turns the scanned 4 into -4, and the undo writes +4 with the same reason.
            Assert.Equal(new[] { "adjust 31@2 OnHandQuantity by -4 (Damaged)", "adjust 31@2 OnHandQuantity by 4 (Damaged)" }, m_oData.Writes);
        }

        [Fact]
        public void UndoingAnInventoryRequestRemovesTheRequisition()
        {
            m_oData.Items.Add(new InventoryManager.InventoryItem { ItemID = 31, Code = "GL-100", Description = "Clear glass", UnitOfStock = "Each",
                ItemLocations = new InventoryManager.ItemLocationList { new InventoryManager.ItemLocation { ItemMasterID = 31, BranchID = 2, Branch = "Main", QuantityOnHand = 10 } } });

            using (Form request = (Form)m_oWindow.OpenScreen("Bar Coding/Inventory Request"))
            {
                Scan(request, "GL-100|3");
                // The undo entry is named by the requisition's text, INT55: 3 GL-100.
                ClickUndo(request, "INT55: 3 GL-100");
                Assert.Equal("Internal requisition INT55 successfully removed", Find<Label>(request, "lblScanStatus").Text);
            }
            Assert.Equal(new[] { "request 3 of GL-100 in unit 1 to 2", "undo INT55: 3 GL-100" }, m_oData.Writes);
        }

        [Fact]
        public void UndoingAReceivedReturnDeletesItAndPutsTheWorkOrderBack()
        {
            m_oData.ReturnOrders.Add(new WorkOrder { WorkOrderID = 41, WorkOrderNumber = "2001 1of1", IsReturn = true, Location = "Dock" });

            using (Form returns = (Form)m_oWindow.OpenScreen("Bar Coding/Receive Returns"))
            {
                Scan(returns, "2001");
                Find<ComboBox>(returns, "cboLocation").SelectedIndex = 0;
                Find<TextBox>(returns, "txtReason").Text = "Wrong size";
                Find<Button>(returns, "btnCommit").PerformClick();
                // The commit's writes are cleared so only the undo's are compared.
                m_oData.Writes.Clear();
                List<string> said = MessageBoxCloser.Answer(() => ClickUndo(returns, "2001 1of1"), dialog => DialogResult.OK);

                Assert.Equal(new[] { "2001 1of1 has been undone." }, said);
            }
            // Undo does three things: it deletes returned unit 7 (the key SaveReturnedUnitInfo set
            // at commit), resets the work order's unit to 0, and moves the order to Dock, where it
            // was before.
            Assert.Equal(new[] { "delete return 7", "work order 41 returned unit 0", "move 2001 1of1 to Dock" }, m_oData.Writes);
        }

        /// <summary>
        /// Adds a sales order sharing the invoice's QuoteID, plus one line of 2 shipped at 50 with
        /// extended price 100. It then stores the invoice, opens Invoices and runs the search so
        /// the screen lists it, answering every dialog on the way with OK.
        /// </summary>
        private Control InvoicesOfOneSalesOrder(TormeVex.Invoicing.Invoice invoice)
        {
            SalesOrder order = new SalesOrder { QuoteID = invoice.QuoteID, SalesOrderNumber = "SO-7", ClientName = "Harbor Homes" };
            m_oData.SalesOrders.Add(order);
            invoice.LineItems.Add(new TormeVex.Invoicing.LIOrder { LineItemMasterNumber = 1, LineNumber = 1, Quantity = 2, QuantityShipped = 2, DealerPrice = 50, DealerExtendedPrice = 100 });
            m_oData.Invoices.Add(invoice.InvoiceID, invoice);
            Control screen = null;
            MessageBoxCloser.Answer(() =>
            {
                screen = m_oWindow.OpenScreen("Invoicing/Invoices");
                Find<Invoicing.InvoiceSearchControl>(screen, "invoiceSearchControl1").DoSearch();
            }, dialog => DialogResult.OK);
            return screen;
        }

        [Fact]
        public void PrintingAnInvoiceMarksItPrintedWritesItsDataAndOffersItsReports()
        {
            TormeVex.Invoicing.Invoice invoice = new TormeVex.Invoicing.Invoice { InvoiceID = Guid.NewGuid(), QuoteID = Guid.NewGuid(), InvoiceNumber = "1001", InvoiceDate = new DateTime(2026, 3, 2) };
            Control screen = InvoicesOfOneSalesOrder(invoice);
            m_oData.ScheduleReports.Add(new SchedulerActiveReport { Name = "Invoice", ReportType = SchedulerActiveReportTypes.Invoice });
            // Printing leaves an XML file named by the invoice ID beside the data access assembly;
            // the test reads it for the number, then deletes it.
            string data = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(typeof(BaseDataAccess).Assembly.Location), invoice.InvoiceID + ".xml");
            // Clears what setup recorded, so only the print's writes are compared.
            m_oData.Writes.Clear();

            List<string> said = MessageBoxCloser.Answer(() => Find<ToolStrip>(screen, "adddelToolbar").Items["btnPrint"].PerformClick(), dialog => DialogResult.Cancel);

            Assert.Equal(new[] { "Choose Reports" }, said);
            // The invoice is marked printed although the report choice was cancelled.
            Assert.Equal(new[] { "printed 1001" }, m_oData.Writes);
            Assert.Contains("1001", System.IO.File.ReadAllText(data));
            System.IO.File.Delete(data);
        }

        [Fact]
        public void SavingTheSalesOrdersInvoiceSavesItWithWhatItBills()
        {
            Control screen = InvoicesOfOneSalesOrder(new TormeVex.Invoicing.Invoice { InvoiceID = Guid.NewGuid(), QuoteID = Guid.NewGuid(), InvoiceNumber = "1001", InvoiceDate = new DateTime(2026, 3, 2) });
            List<string> said = MessageBoxCloser.Answer(() => Find<ToolStrip>(screen, "adddelToolbar").Items["btnSave"].PerformClick(), dialog => DialogResult.OK);

            Assert.Empty(said);
            // SubTotal 100 is the single line's extended price, 2 x 50.
            Assert.Equal(100, m_oData.SavedInvoices.Single().SubTotal);
        }

        [Fact]
        public void AnEditedTrailerIsSavedUnderItsOwnID()
        {
            // Grants the user MPShpEditTrail with value 1 before the trailers screen opens.
            m_oData.User.SecurityXML = "<ZALDETIASecurity><MPShpEditTrail Value=\"1\" /></ZALDETIASecurity>";
            m_oData.Trucks.Add(new Truck { ID = 1, Name = "T-48", Capacity = 42000, BranchID = 5, BranchName = "South" });

            Control trailers = m_oWindow.OpenScreen("Shipping/Trailers");
            Find<ListView>(trailers, "lvTrailers").Items[0].Selected = true;
            // Types 50000 into the edit dialog and clicks its OK; returning the dialog's own
            // result closes it as that click set it.
            MessageBoxCloser.Answer(() => Find<ToolStrip>(trailers, "ToolStrip1").Items["btnEdit"].PerformClick(), dialog =>
            {
                Find<TextBox>(dialog, "txtCapacity").Text = "50000";
                Find<Button>(dialog, "btnOK").PerformClick();
                return dialog.DialogResult;
            });
            // ID 1, name T-48 and branch 5 are kept; only the capacity changed.
            Assert.Equal(new[] { "save trailer 1 T-48 50000 branch 5" }, m_oData.Writes);
        }
    }
}
