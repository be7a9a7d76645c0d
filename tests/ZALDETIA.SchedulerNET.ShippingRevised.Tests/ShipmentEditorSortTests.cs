using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using TormeVex;
using TormeVex.NameValue;
using TormeVex.Scheduling;
using TormeVex.Security;
using ZALDETIA.ApplicationObject;
using ZALDETIA.User;
using Xunit;

namespace ZALDETIA.SchedulerNET.ShippingRevised.Tests
{
    public class ShipmentEditorSortTests
    {
        /// <summary>The lists the shipment editor fills, empty, in place of the scheduler database.</summary>
        private class EditorData : BaseDataAccess
        {
            public override ShippingZoneList GetShippingZones()
            {
                return new ShippingZoneList();
            }

            public override ShippingMethodList GetShippingMethods()
            {
                return new ShippingMethodList();
            }

            public override NameGUIDList GetDrivers()
            {
                return new NameGUIDList();
            }

            public override System.Data.SqlClient.SqlConnection GetFENMEROConn()
            {
                return new System.Data.SqlClient.SqlConnection();
            }
        }

        /// <summary>A scheduler configuration read from an encrypted file with no settings of its own.</summary>
        private static SchedulerConfiguration Configuration()
        {
            string folder = Path.Combine(Path.GetTempPath(), "scheduler-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            try
            {
                new Encryption().Encrypt("<scheduler><config /></scheduler>", Path.Combine(folder, "scheduler.config.enc"));
                return new SchedulerConfiguration(folder, "");
            }
            finally
            {
                Directory.Delete(folder, true);
            }
        }

        /// <summary>
        /// The shipment editor's group list sorts a clicked column by that column's type: without the Return column (returned
        /// goods off), the Window Count column is still the sixth and sorts as a number (it took the type of the column after it).
        /// </summary>
        [Fact]
        public void TheWindowCountColumnSortsByNumberWhenTheReturnColumnIsLeftOut()
        {
            Shipment shipment = new Shipment();
            shipment.WorkOrderGroups.Add(new WorkOrderGroup { ID = 1, WorkOrderGroupNumber = "5001", TotalWindowCount = 10 });
            shipment.WorkOrderGroups.Add(new WorkOrderGroup { ID = 2, WorkOrderGroupNumber = "5002", TotalWindowCount = 9 });
            clsApplicationObject application = new clsApplicationObject { User = new clsUser { UserName = "planner" } };
            using (FormAddEditShipment form = new FormAddEditShipment(application, new EditorData(), Configuration(), shipment, true))
            {
                form.Show();
                ListView groups = (ListView)form.Controls.Find("lvWorkOrderGroups", true)[0];
                typeof(ListView).GetMethod("OnColumnClick", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(groups, new object[] { new ColumnClickEventArgs(6) });

                Assert.Equal(new[] { "9", "10" }, groups.Items.Cast<ListViewItem>().Select(i => i.SubItems[6].Text));
            }
        }
    }
}
