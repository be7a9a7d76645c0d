/*
 * Checks that picking a shipment in the split-into-assemblies dialog's grid for a parent assembly
 * also assigns that shipment to the assembly's child. The test fills the dialog's private shipment
 * list and loads a two-assembly work order through private members reached by reflection. It then
 * edits the parent's cell as a user would and reads back both assembly objects and the child's
 * grid row.
 */
using System.Collections;
using System.Data;
using System.Reflection;
using System.Windows.Forms;
using TormeVex.Scheduling;
using Xunit;

namespace ZALDETIA.SchedulerNET.ShippingRevised.Tests
{
    public class SplitAssembliesTests
    {
        [Fact]
        public void AShipmentChosenForAnAssemblyIsTheOneItAndItsSubAssembliesAreSplitTo()
        {
            var dlg = new SplitWorkOrderIntoAssemblies();
            // The open shipments, as the server's GetOpenShipments fills the grid's drop-down.
            var shipments = new DataTable();
            shipments.Columns.Add("ShipmentID", typeof(int));
            shipments.Columns.Add("ShipmentName", typeof(string));
            shipments.Rows.Add(1, "First");
            shipments.Rows.Add(2, "Second");
            // ddlShipments is private, so reflection fetches it, and FillWithData is given the
            // table together with its value column and display column names.
            object list = typeof(SplitWorkOrderIntoAssemblies).GetField("ddlShipments", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(dlg);
            list.GetType().GetMethod("FillWithData").Invoke(list, new object[] { shipments, "ShipmentID", "ShipmentName" });
            var frame = new AssemblySequence { AssemblyID = 1, SequenceNumber = 1, AddToNewShipment = true };
            // ParentAssemblyID = 1 makes the sash a sub-assembly of the frame, so it is expected
            // to follow the frame's choice.
            var sash = new AssemblySequence { AssemblyID = 2, ParentAssemblyID = 1, SequenceNumber = 2, AddToNewShipment = true };
            var order = new WorkOrder { WorkOrderNumber = "WO-1", SplitFlag = true, Assemblies = new ArrayList { frame, sash } };
            dlg.Show();
            // PopulateAssemblies is private, so reflection calls it, and it is called only after
            // Show has displayed the form.
            typeof(SplitWorkOrderIntoAssemblies).GetMethod("PopulateAssemblies", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(dlg, new object[] { order });

            // The user picks "Second" in the frame's Add to Shipment cell.
            var cells = (DataGridView)dlg.Controls.Find("grdAssemblies", true)[0].Controls[0];
            cells.CurrentCell = cells.Rows[0].Cells["colAddToShipment"];
            cells.BeginEdit(true);
            cells.EditingControl.Text = "Second";
            // EndEdit commits the typed text, and the asserts expect the display name "Second" to
            // be turned back into ShipmentID 2.
            cells.EndEdit();

            Assert.Equal(2, frame.AddToNewShipmentID);
            Assert.Equal(2, sash.AddToNewShipmentID);
            Assert.Equal("Second", cells.Rows[1].Cells["colAddToShipment"].FormattedValue);
            dlg.Close();
        }
    }
}
