/*
 * Checks that receiving a container transfer already marked as transferred adds the moved quantity
 * to the target container's stock. RecordingDataAccess holds each container's items and records
 * each write as text.
 */
using System.Collections.Generic;
using Xunit;
using ZALDETIA.InventoryManager;
using ZALDETIA.ItemMasterControl;

namespace ZALDETIA.SchedulerNET.Tests
{
    public class InventoryTransferTests
    {
        [Fact]
        public void ClosingASentContainerTransferCreditsTheTargetContainer()
        {
            RecordingDataAccess data = RecordingDataAccess.Configured("");
            data.ContainerItems[1] = new List<ItemContainer> { new ItemContainer { ItemID = 31, ContainerID = 1, QtyOnHand = 4 } };
            data.ContainerItems[2] = new List<ItemContainer> { new ItemContainer { ItemID = 31, ContainerID = 2, QtyOnHand = 2 } };
            InventoryTransfer transfer = new InventoryTransfer(data.SchedulerConfiguration) { LocationFrom = 1, LocationTo = 2, Status = InventoryTransferStatus.Transfered };
            transfer.Initialize(data, 7);
            transfer.ItemTransfers.Add(new ItemTransfer { ItemMasterID = 31, Quantity = 3, ItemType = ItemTypeInventoryTransfer.Container });

            transfer.Save(transfer, InventoryTransferStatus.Received);

            // Container 2's 2 plus the 3 moved gives 5; container 1's 4 is not written at all.
            Assert.Equal(new[] { "container 2 holds 5 of item 31" }, data.Writes);
        }
    }
}
