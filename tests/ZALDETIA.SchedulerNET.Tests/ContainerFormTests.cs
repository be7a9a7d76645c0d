using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using ZALDETIA.ApplicationObject;
using ZALDETIA.Controls;
using ZALDETIA.InventoryManager;
using ZALDETIA.User;
using Xunit;

namespace ZALDETIA.SchedulerNET.Tests
{
    /// <summary>Stands in for the scheduler database's container calls: answers with the types, locations and containers a test gives and keeps what the container form saves.</summary>
    public class ContainerData : BaseDataAccess
    {
        public List<ContainerType> Types = new List<ContainerType>();
        public List<Container> Containers = new List<Container>();
        public List<string> Writes = new List<string>();
        /// <summary>
        /// Every location query returns this one branch, and its ID 4 and name "Main" appear in the
        /// saved container line.
        /// </summary>
        public InventoryManager.Branch Location = new InventoryManager.Branch { BranchID = 4, BranchName = "Main" };

        public override BranchList GetAllLocation(bool ParentBranch) { return new BranchList { Location }; }
        public override List<ContainerType> GetAllContainerTypes() { return Types; }
        public override List<Container> GetAllActiveContainers() { return Containers; }
        /// <summary>
        /// Ignores both arguments and always returns a new branch 4, "Main".
        /// </summary>
        public override InventoryManager.Branch GetParentBranch(int BranchID, bool IsLocation) { return new InventoryManager.Branch { BranchID = 4, BranchName = "Main" }; }
        /// <summary>
        /// Records prefix and number, so "type BOX 42" shows the type's number raised from 41 when
        /// a container is coded from it.
        /// </summary>
        public override void SaveContainerType(ContainerType Type) { Writes.Add("type " + Type.Prefix + " " + Type.Number); }
        /// <summary>
        /// Sets ContainerID to 12 on the caller's object before recording, so after the save that
        /// object carries ID 12.
        /// </summary>
        public override void SaveContainer(Container Container) { Container.ContainerID = 12; Writes.Add("container " + Container.ContainerCode + " at " + Container.LocationID + " " + Container.BranchName); }
        public override void SaveContainerTransaction(ContainerTransaction Transaction) { Writes.Add("transaction " + Transaction.Title); }
        /// <summary>
        /// Only the new parent ID is recorded, so "parent 0" stands for a container saved with no
        /// parent.
        /// </summary>
        public override void UpdateContainerItemID(int PreviousParentContainerID, int ContainerID, string ContainerCode, int ParentContainerID) { Writes.Add("parent " + ParentContainerID); }
        public override ContainerWithQuantity GetContainer(int ContainerID, bool CalculateTotalQuantityOnHand)
        {
            // First throws InvalidOperationException when no entry in Containers has the ID, so a
            // test must list every container the form loads.
            Container container = Containers.First(c => c.ContainerID == ContainerID);
            // The copy always reports IsActive as true and carries over only the code, parent,
            // location and type.
            return new ContainerWithQuantity { ContainerID = ContainerID, ContainerCode = container.ContainerCode, ParentContainerID = container.ParentContainerID,
                LocationID = container.LocationID, ContainerTypeID = container.ContainerTypeID, IsActive = true };
        }
        public List<ItemContainer> Items = new List<ItemContainer>();
        /// <summary>
        /// Returns the same Items list for whatever container is requested.
        /// </summary>
        public override List<ItemContainer> GetAllItemsForContainer(int ContainerID) { return Items; }
        /// <summary>
        /// Records only the title and drops the before and after chains, which ChainData keeps
        /// instead.
        /// </summary>
        public override void BubbleUpContainerTransaction(int ContainerID, string Title, List<ContainerWithQuantity> Before, List<ContainerWithQuantity> After) { Writes.Add("bubble " + Title); }
    }

    public class ContainerFormTests
    {
        private static T Find<T>(Control parent, string name) where T : Control
        {
            return (T)parent.Controls.Find(name, true)[0];
        }

        [Fact]
        public void ANewContainerIsCodedAfterItsTypesLastNumberAndSavedWithItsTypeAndBranchMove()
        {
            RecordingDataAccess config = RecordingDataAccess.Configured("");
            ContainerData data = new ContainerData();
            // The security XML holds only TPContainerAdd, the right this new-container test relies
            // on.
            clsUser user = new clsUser { UserName = "stock", UserID = Guid.NewGuid(), SecurityXML = "<ZALDETIASecurity><TPContainerAdd Value=\"1\" /></ZALDETIASecurity>" };
            data.Initialize("", "", "", Guid.Empty, config.SchedulerConfiguration, user, "");
            data.Types.Add(new ContainerType { ContainerTypeID = 2, Name = "Box", Prefix = "BOX", Number = 41 });
            // The IDs come from the code lengths (6, 4 and 5), which are distinct and none of
            // which is 12.
            foreach (string code in new[] { "BOX-10", "CART", "BOX-9" })
                data.Containers.Add(new Container { ContainerID = code.Length, ContainerCode = code });

            using (FormContainer form = new FormContainer(null, data, new clsApplicationObject { User = user }, config.SchedulerConfiguration))
            {
                form.Show();
                // The possible parents: none first, then by prefix and number (BOX-9 before BOX-10).
                Assert.Equal(new[] { "None", "BOX-9", "BOX-10", "CART" },
                    Find<AutoCompleteComboBox>(form, "cboParent").Items.Cast<object>().Select(i => i is Container ? ((Container)i).ContainerCode : i.ToString()));
                // Box's number 41 plus one, padded to three digits after the prefix and a dash,
                // gives "BOX-042".
                Assert.Equal("BOX-042", Find<TextBox>(form, "txtContainerCode").Text);

                Find<Button>(form, "btnSave").PerformClick();

                // One save is expected to produce, in order: the type with its new number, the
                // container at branch 4, its transaction, its parent link (0, no parent), then one
                // bubble for the Out side and one for the In side.
                Assert.Equal(new[] { "type BOX 42", "container BOX-042 at 4 Main", "transaction New Container; Branch Movement", "parent 0",
                    "bubble New Container; Branch Movement (BOX-042 - Out)", "bubble New Container; Branch Movement (BOX-042 - In)" }, data.Writes);
                Assert.Equal(DialogResult.OK, form.DialogResult);
            }
        }

        [Fact]
        public void AContainerCannotBeMovedIntoOneOfItsOwnChildren()
        {
            RecordingDataAccess config = RecordingDataAccess.Configured("");
            ContainerData data = new ContainerData();
            clsUser user = new clsUser { UserName = "stock", UserID = Guid.NewGuid(), SecurityXML = "<ZALDETIASecurity><TPContainerEdit Value=\"1\" /></ZALDETIASecurity>" };
            data.Initialize("", "", "", Guid.Empty, config.SchedulerConfiguration, user, "");
            data.Types.Add(new ContainerType { ContainerTypeID = 2, Name = "Box", Prefix = "BOX", Number = 42 });
            data.Containers.Add(new Container { ContainerID = 12, ContainerCode = "BOX-042", ContainerTypeID = 2, LocationID = 4 });
            // ParentContainerID 12 puts BOX-009 inside BOX-042, the container being edited.
            data.Containers.Add(new Container { ContainerID = 5, ContainerCode = "BOX-009", ContainerTypeID = 2, LocationID = 4, ParentContainerID = 12 });

            // The added 12 is the ID of the container loaded for editing, BOX-042.
            using (FormContainer form = new FormContainer(null, data, new clsApplicationObject { User = user }, 12, config.SchedulerConfiguration))
            {
                form.Show();
                AutoCompleteComboBox parents = Find<AutoCompleteComboBox>(form, "cboParent");
                // FindStringExact gives the index of the entry whose text is exactly "BOX-009".
                parents.SelectedIndex = parents.FindStringExact("BOX-009");

                string message = MessageBoxCloser.Run(() => Find<Button>(form, "btnSave").PerformClick());

                Assert.Equal("BOX-042 is a child of BOX-009. Please choose a valid parent container to continue.", message);
                // The refusal must come before any save call.
                Assert.Empty(data.Writes);
            }
        }

        [Fact]
        public void AnActiveContainerOpensWithoutSaveForAUserWithoutEditRights()
        {
            RecordingDataAccess config = RecordingDataAccess.Configured("");
            ContainerData data = new ContainerData();
            // The security root holds no rights elements, so the user has neither add nor edit
            // rights.
            clsUser user = new clsUser { UserName = "viewer", UserID = Guid.NewGuid(), SecurityXML = "<ZALDETIASecurity />" };
            data.Initialize("", "", "", Guid.Empty, config.SchedulerConfiguration, user, "");
            data.Types.Add(new ContainerType { ContainerTypeID = 2, Name = "Box", Prefix = "BOX", Number = 42 });
            data.Containers.Add(new Container { ContainerID = 12, ContainerCode = "BOX-042", ContainerTypeID = 2, LocationID = 4 });

            using (FormContainer form = new FormContainer(null, data, new clsApplicationObject { User = user }, 12, config.SchedulerConfiguration))
            {
                form.Show();
                // Save is expected to be disabled even though the container is active.
                Assert.False(Find<Button>(form, "btnSave").Enabled);
            }
        }

        /// <summary>
        /// Overrides the bubble-up call to keep, for each call, the codes of the before chain and
        /// the after chain joined by " &gt; ", so no bubble lines reach Writes.
        /// </summary>
        private class ChainData : ContainerData
        {
            public List<string> Chains = new List<string>();
            public override void BubbleUpContainerTransaction(int ContainerID, string Title, List<ContainerWithQuantity> Before, List<ContainerWithQuantity> After)
            {
                // string.Join over an empty list gives an empty string, so a call with two empty
                // chains records " > ".
                Chains.Add(string.Join(",", Before.Select(c => c.ContainerCode)) + " > " + string.Join(",", After.Select(c => c.ContainerCode)));
            }
        }

        [Fact]
        public void AContainerTakenOutOfItsParentBubblesThatParentOnce()
        {
            RecordingDataAccess config = RecordingDataAccess.Configured("");
            ChainData data = new ChainData();
            clsUser user = new clsUser { UserName = "stock", UserID = Guid.NewGuid(), SecurityXML = "<ZALDETIASecurity><TPContainerEdit Value=\"1\" /></ZALDETIASecurity>" };
            data.Initialize("", "", "", Guid.Empty, config.SchedulerConfiguration, user, "");
            data.Types.Add(new ContainerType { ContainerTypeID = 2, Name = "Box", Prefix = "BOX", Number = 42 });
            // BOX-042 starts inside CART, which has ID 5.
            data.Containers.Add(new Container { ContainerID = 12, ContainerCode = "BOX-042", ContainerTypeID = 2, LocationID = 4, ParentContainerID = 5 });
            data.Containers.Add(new Container { ContainerID = 5, ContainerCode = "CART", ContainerTypeID = 2, LocationID = 4 });

            using (FormContainer form = new FormContainer(null, data, new clsApplicationObject { User = user }, 12, config.SchedulerConfiguration))
            {
                form.Show();
                // Index 0 is the "None" entry, as the first test's parent list shows, so this save
                // takes BOX-042 out of CART with no new parent.
                Find<AutoCompleteComboBox>(form, "cboParent").SelectedIndex = 0;
                Find<Button>(form, "btnSave").PerformClick();

                // Out: the old parent before and after the move; In: no new parent.
                Assert.Equal(new[] { "CART > CART", " > " }, data.Chains);
            }
        }

        [Fact]
        public void EditQuantityOpensOnAPartHeldBelowZero()
        {
            RecordingDataAccess config = RecordingDataAccess.Configured("");
            ContainerData data = new ContainerData();
            clsUser user = new clsUser { UserName = "stock", UserID = Guid.NewGuid(), SecurityXML = "<ZALDETIASecurity><TPContainerEdit Value=\"1\" /></ZALDETIASecurity>" };
            data.Initialize("", "", "", Guid.Empty, config.SchedulerConfiguration, user, "");
            data.Types.Add(new ContainerType { ContainerTypeID = 2, Name = "Box", Prefix = "BOX", Number = 42 });
            data.Containers.Add(new Container { ContainerID = 12, ContainerCode = "BOX-042", ContainerTypeID = 2, LocationID = 4 });
            // Adding a part whose location holds less than one puts that quantity (here -3) in the container.
            data.Items.Add(new ItemContainer { ItemID = 7, Code = "HINGE", ItemType = ItemTypeInventoryTransfer.Part, ContainerID = 12, LocationID = 4, QtyOnHand = -3 });

            using (FormContainer form = new FormContainer(null, data, new clsApplicationObject { User = user }, 12, config.SchedulerConfiguration))
            {
                form.Show();
                // Selecting the row first gives the menu command a part to act on.
                Find<ListView>(form, "lstItems").Items[0].Selected = true;
                // mnuEditQuantity is a private field, so reflection fetches the menu item in order
                // to click it.
                MenuItem edit = (MenuItem)typeof(FormContainer).GetField("mnuEditQuantity", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).GetValue(form);

                // The callback answers Cancel to each dialog, and the test expects exactly one
                // dialog, reported as "Edit Quantity", for the part with -3 on hand.
                Assert.Equal(new[] { "Edit Quantity" }, MessageBoxCloser.Answer(() => edit.PerformClick(), dialog => DialogResult.Cancel));
            }
        }

        private class SearchData : BaseDataAccess
        {
            public List<int> SearchedContainers = new List<int>();
            public override List<object> SearchAssemblyWO(string SearchText, int ContainerID, ItemTypeInventoryTransfer ItemType, bool FromContainer)
            {
                // Records the container ID each search passes, which is the only thing the last
                // test checks.
                SearchedContainers.Add(ContainerID);
                return new List<object>();
            }
            /// <summary>
            /// Both lookups return empty lists, so the picker has nothing to list whatever the
            /// search finds.
            /// </summary>
            public override List<TormeVex.Scheduling.WorkOrder> GetWorkorder(string IDs, int ContainerID, bool Loaded, bool FromContainer, bool IncludeShipped) { return new List<TormeVex.Scheduling.WorkOrder>(); }
            public override List<TormeVex.Scheduling.AssemblySequence> GetAssembly(string IDs, int ContainerID, bool Loaded, bool FromContainer, bool IncludeShipped) { return new List<TormeVex.Scheduling.AssemblySequence>(); }
        }

        [Fact]
        public void ASearchInAPickerOpenedFromAContainerLooksInThatContainerForWorkOrdersAsForAssemblies()
        {
            SearchData data = new SearchData();
            // false sets up the assembly view and true the work-order view, each on a new form
            // opened with container 12 and true.
            foreach (bool workOrders in new[] { false, true })
                using (ItemMasterControl.FormSelectAssemblyWO form = new ItemMasterControl.FormSelectAssemblyWO(12, data, "", true))
                {
                    if (workOrders) form.SetupWorkorderView(false); else form.SetupAssemblyView(false);
                    form.Show();
                    Find<TextBox>(form, "txtSearch").Text = "7";
                    Find<Button>(form, "btnSearch").PerformClick();
                }

            // One search per view is expected, and each must pass the 12 the form was opened with.
            Assert.Equal(new[] { 12, 12 }, data.SearchedContainers);
        }
    }
}
