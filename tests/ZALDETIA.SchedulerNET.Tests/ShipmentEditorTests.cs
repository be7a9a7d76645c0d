/*
 * Opens the shipment editor on a shipment served from memory, moves to the trailer tab, picks the
 * other trailer in the chooser dialog and saves. The DataAccess subclass returns one shipment row
 * for GetShipmentsByIDs and an empty table for any other query, and it supplies two trucks. It
 * also records each scalar call as its procedure and @TruckingID value, and that record is what
 * the test finally compares.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;
using TormeVex;
using TormeVex.NameValue;
using TormeVex.Scheduling;
using Xunit;
using ZALDETIA.ApplicationObject;
using ZALDETIA.SchedulerNET.ShippingRevised;
using ZALDETIA.User;

namespace ZALDETIA.SchedulerNET.Tests
{
    public class ShipmentEditorTests
    {
        /// <summary>The scheduler database of one shipment (3, on trailer 7) and two trailers; keeps the trailer a shipment is saved with.</summary>
        private class ShipmentData : RecordingDataAccess
        {
            /// <summary>
            /// Only GetShipmentsByIDs gets a row: shipment 3, named Route 9, on TruckingID 7. Every
            /// other query sees an empty table with no columns.
            /// </summary>
            protected override DataTable Query(string procedure, params object[] parameters)
            {
                DataTable rows = new DataTable();
                if (procedure == "GetShipmentsByIDs")
                {
                    rows.Columns.Add("ID", typeof(int));
                    rows.Columns.Add("Name");
                    rows.Columns.Add("TruckingID", typeof(int));
                    rows.Rows.Add(3, "Route 9", 7);
                }
                return rows;
            }

            protected override object Scalar(string procedure, params object[] parameters)
            {
                // Parameters arrive as name/value pairs, so the value follows its name; the save
                // in the test records "AddSmartShipment trailer 9". If @TruckingID were absent,
                // IndexOf would return -1, the index would become 0, and the first parameter would
                // be recorded instead.
                Writes.Add(procedure + " trailer " + parameters[Array.IndexOf(parameters, "@TruckingID") + 1]);
                // Every scalar call returns 3, whatever its procedure.
                return 3;
            }

            public override TruckList GetAllTrucks(string BranchID)
            {
                // Truck 7 is the one the shipment was saved on. Truck 9 is second in the list and
                // is the one the test picks from the chooser.
                return new TruckList { new Truck { ID = 7, Name = "T-48", Capacity = 42000 }, new Truck { ID = 9, Name = "T-50", Capacity = 45000 } };
            }

            public override ShippingZoneList GetShippingZones() { return new ShippingZoneList(); }

            public override ShippingMethodList GetShippingMethods() { return new ShippingMethodList(); }

            public override NameGUIDList GetDrivers() { return new NameGUIDList(); }

            public override bool CheckShipmentName(string Name) { return false; }
        }

        /// <summary>
        /// A reopened shipment shows the trailer it was saved with, and a trailer picked in its place on the trailer tab is the one
        /// saved (the trailer's ID was never read from the shipment nor written from the pick).
        /// </summary>
        [Fact]
        public void AReopenedShipmentShowsItsTrailerAndIsSavedWithTheTrailerPicked()
        {
            SchedulerConfiguration config = RecordingDataAccess.Configured("").SchedulerConfiguration;
            ShipmentData data = new ShipmentData();
            clsApplicationObject application = new clsApplicationObject { User = new clsUser { UserName = "planner" } };
            using (FormAddEditShipment form = new FormAddEditShipment(application, data, config, data.GetShipment(3), true))
            {
                form.Show();
                TabControl tabs = (TabControl)form.Controls.Find("tabShipment", true)[0];
                tabs.SelectedTab = tabs.TabPages["tpTrailer"];
                // T-48 shows that the trailer's name was looked up from the shipment's TruckingID
                // 7 among the trucks from GetAllTrucks.
                Assert.Equal("T-48", form.Controls.Find("txtTrailerName", true)[0].Text);
                // The chooser is answered by selecting its second list item before returning OK,
                // so the pick is T-50, ID 9.
                MessageBoxCloser.Answer(() => ((Button)form.Controls.Find("btnChooseTrailer", true)[0]).PerformClick(), dialog =>
                {
                    ((ListView)dialog.Controls[0]).Items[1].Selected = true;
                    return DialogResult.OK;
                });
                ((Button)form.Controls.Find("btnSave", true)[0]).PerformClick();
            }

            // Exactly one write is expected, and it carries the picked trailer 9 rather than the
            // loaded 7.
            Assert.Equal(new[] { "AddSmartShipment trailer 9" }, data.Writes);
        }
    }
}
