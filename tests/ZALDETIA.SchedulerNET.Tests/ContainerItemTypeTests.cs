/*
 * Checks that the container form lists each item of a container with its code, item type and
 * quantity, and that a nested container's row shows that container's total quantity rather than
 * its own on-hand count. HoldingData supplies container 12's items and every container's total.
 * The test fills the type and container lists, opens the form on container 12 and reads the first
 * three columns of the list view.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using ZALDETIA.ApplicationObject;
using ZALDETIA.InventoryManager;
using ZALDETIA.User;
using Xunit;

namespace ZALDETIA.SchedulerNET.Tests
{
    public class ContainerItemTypeTests
    {
        private class HoldingData : ContainerData
        {
            public override List<ItemContainer> GetAllItemsForContainer(int ContainerID)
            {
                // Only container 12 has items: a part with 3 on hand and the nested container
                // BOX-009, whose own QtyOnHand is 1; any other ID gets an empty list.
                return ContainerID != 12 ? new List<ItemContainer>() : new List<ItemContainer>
                {
                    new ItemContainer { ContainerID = 12, ItemID = 7, Code = "HINGE", ItemType = ItemTypeInventoryTransfer.Part, QtyOnHand = 3 },
                    new ItemContainer { ContainerID = 12, ItemID = 5, Code = "BOX-009", ItemType = ItemTypeInventoryTransfer.Container, QtyOnHand = 1 }
                };
            }

            /// <summary>
            /// Every container reports a total of 5, which is why the BOX-009 row is expected to
            /// read 5, not 1.
            /// </summary>
            public override double GetTotalQuantityOnHandOfContainer(int ContainerID) { return 5; }
        }

        [Fact]
        public void AContainersListNamesEachItemsTypeAndANestedContainerShowsItsWholeQuantity()
        {
            RecordingDataAccess config = RecordingDataAccess.Configured("");
            HoldingData data = new HoldingData();
            // The security XML grants TPContainerEdit to the user the form is opened for.
            clsUser user = new clsUser { UserName = "stock", UserID = Guid.NewGuid(), SecurityXML = "<ZALDETIASecurity><TPContainerEdit Value=\"1\" /></ZALDETIASecurity>" };
            data.Initialize("", "", "", Guid.Empty, config.SchedulerConfiguration, user, "");
            data.Types.Add(new ContainerType { ContainerTypeID = 2, Name = "Box", Prefix = "BOX", Number = 42 });
            data.Containers.Add(new Container { ContainerID = 12, ContainerCode = "BOX-042", ContainerTypeID = 2, LocationID = 4 });
            data.Containers.Add(new Container { ContainerID = 5, ContainerCode = "BOX-009", ContainerTypeID = 2, LocationID = 4, ParentContainerID = 12 });

            using (FormContainer form = new FormContainer(null, data, new clsApplicationObject { User = user }, 12, config.SchedulerConfiguration))
            {
                form.Show();
                ListView items = (ListView)form.Controls.Find("lstItems", true)[0];

                Assert.Equal(new[] { "HINGE Part 3", "BOX-009 Container 5" },
                    items.Items.Cast<ListViewItem>().Select(i => i.SubItems[0].Text + " " + i.SubItems[1].Text + " " + i.SubItems[2].Text));
            }
        }
    }
}
