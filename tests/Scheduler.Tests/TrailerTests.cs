/*
 * ScreenData overrides give the user two parent branches, North (3) and South (5), with South as
 * the default. They list trailers per branch and log saves and deletes in Writes. The tests drive
 * the Shipping Trailers screen through its toolbar and test the AddEditTrailer dialog on its own.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using TormeVex.Scheduling;
using Xunit;
using ZALDETIA.SchedulerNET.ShippingRevised;

namespace ZALDETIA.SchedulerNET.Tests
{
    /// <summary>The trailer screen's calls.</summary>
    public partial class ScreenData
    {
        public List<Truck> Trucks = new List<Truck>();

        public override DataSet GetUserParentBranches(Guid UserID)
        {
            DataSet branches = new DataSet();
            branches.Tables.Add(Table("Name"));
            branches.Tables[0].Columns.Add("BranchID", typeof(int));
            // Each row holds a branch name and its BranchID, and AddEditTrailer also receives this
            // DataSet in the dialog test.
            branches.Tables[0].Rows.Add("North", 3);
            branches.Tables[0].Rows.Add("South", 5);
            return branches;
        }

        public override int GetUserParentBranchDefault(Guid UserID)
        {
            // Branch 5 is the default, so the screen first lists only T-48 and gives a new trailer
            // branch 5.
            return 5;
        }

        public override TruckList GetAllTrucks(string BranchID)
        {
            TruckList trucks = new TruckList();
            // The branch ID "0" returns trucks of every branch; any other value matches the text
            // form of BranchID.
            trucks.AddRange(Trucks.Where(t => BranchID == "0" || t.BranchID.ToString() == BranchID).Select(t => t.CloneMe()));
            return trucks;
        }

        public override void AddSmartTruck(Truck Truck)
        {
            // ID 0 marks a new truck, which gets Count + 1, so with two trucks seeded it becomes
            // 3. A truck that already has an ID is only logged.
            if (Truck.ID == 0)
            {
                Truck.ID = Trucks.Count + 1;
                Trucks.Add(Truck);
            }
            Writes.Add("save trailer " + Truck.ID + " " + Truck.Name + " " + Truck.Capacity + " branch " + Truck.BranchID);
        }

        public override void DeleteTruck(Truck Truck)
        {
            // Removes by ID, so the screen's own Truck object need not be the instance held in
            // Trucks.
            Trucks.RemoveAll(t => t.ID == Truck.ID);
            Writes.Add("delete trailer " + Truck.ID);
        }
    }

    /// <summary>Shipping's trailer screen (TrailerControl) and its add/edit dialog.</summary>
    public partial class ScreenTests
    {
        /// <summary>
        /// The security XML grants the add and delete rights. Edit starts disabled while nothing is
        /// selected. The new trailer is saved as ID 3 in branch 5, and answering Yes deletes T-48
        /// (ID 1), giving the two logged writes in order.
        /// </summary>
        [Fact]
        public void TheTrailersOfTheUsersBranchAreListedAndATrailerAddedThereAndDeleted()
        {
            m_oData.User.SecurityXML = "<ZALDETIASecurity><MPShpAddTrail Value=\"1\" /><MPShpDeleteTrail Value=\"1\" /></ZALDETIASecurity>";
            m_oData.Trucks.Add(new Truck { ID = 1, Name = "T-48", Capacity = 42000, BranchID = 5, BranchName = "South" });
            m_oData.Trucks.Add(new Truck { ID = 2, Name = "N-53", Capacity = 45000, BranchID = 3, BranchName = "North" });

            Control trailers = m_oWindow.OpenScreen("Shipping/Trailers");
            ListView list = Find<ListView>(trailers, "lvTrailers");
            ToolStrip toolStrip = Find<ToolStrip>(trailers, "ToolStrip1");
            Assert.Equal(new[] { "T-48" }, list.Items.Cast<ListViewItem>().Select(i => i.Text));
            Assert.False(toolStrip.Items["btnEdit"].Enabled);

            MessageBoxCloser.Answer(() => toolStrip.Items["btnAdd"].PerformClick(), dialog =>
            {
                Find<TextBox>(dialog, "txtName").Text = "T-53";
                Find<TextBox>(dialog, "txtCapacity").Text = "45000";
                Find<Button>(dialog, "btnOK").PerformClick();
                return dialog.DialogResult;
            });
            Assert.Equal(new[] { "T-48", "T-53" }, list.Items.Cast<ListViewItem>().Select(i => i.Text));

            list.Items[0].Selected = true;
            MessageBoxCloser.Answer(() => toolStrip.Items["btnDelete"].PerformClick(), dialog => DialogResult.Yes);
            Assert.Equal(new[] { "T-53" }, list.Items.Cast<ListViewItem>().Select(i => i.Text));
            Assert.Equal(new[] { "save trailer 3 T-53 45000 branch 5", "delete trailer 1" }, m_oData.Writes);
        }

        /// <summary>
        /// A capacity of "heavy" raises the shown message. DialogResult stays None, so the dialog
        /// would stay open, and the Truck keeps its capacity of 42000.
        /// </summary>
        [Fact]
        public void TheTrailerDialogRefusesACapacityThatIsNoNumberAndLeavesTheTrailerAsItWas()
        {
            Truck truck = new Truck { Name = "T-48", Capacity = 42000 };
            using (AddEditTrailer dialog = new AddEditTrailer())
            {
                dialog.Initialize(truck, true, m_oData.GetUserParentBranches(Guid.Empty), 0);
                dialog.Show();
                Find<TextBox>(dialog, "txtCapacity").Text = "heavy";
                string said = MessageBoxCloser.Run(() => Find<Button>(dialog, "btnOK").PerformClick());
                Assert.Equal("The capacity and the area capacity must be numbers.", said);
                Assert.Equal(DialogResult.None, dialog.DialogResult);
            }
            Assert.Equal(42000, truck.Capacity);
        }
    }
}
