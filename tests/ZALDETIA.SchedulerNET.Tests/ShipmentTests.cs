/*
 * Checks Shipment's load totals and its serialization round trip on the two-group shipment that
 * TwoDrops builds.
 */
using System;
using TormeVex.Scheduling;
using Xunit;

namespace ZALDETIA.SchedulerNET.Tests
{
    public class ShipmentTests
    {
        /// <summary>
        /// The first group, quantity 3, holds orders weighing 120.5 and 80 with 4 and 2 windows.
        /// The second, quantity 5, holds one order of 50 with 6 windows. Group IDs are fresh GUIDs
        /// on every call.
        /// </summary>
        private static Shipment TwoDrops()
        {
            Shipment shipment = new Shipment();
            shipment.ID = 12;
            shipment.ShipmentNumber = 4;
            WorkOrderGroup first = new WorkOrderGroup { ID = Guid.NewGuid(), Quantity = 3 };
            first.WorkOrders.Add(new WorkOrder { WindowCount = 4, TotalWeight = 120.5 });
            first.WorkOrders.Add(new WorkOrder { WindowCount = 2, TotalWeight = 80 });
            WorkOrderGroup second = new WorkOrderGroup { ID = Guid.NewGuid(), Quantity = 5 };
            second.WorkOrders.Add(new WorkOrder { WindowCount = 6, TotalWeight = 50 });
            shipment.WorkOrderGroups.Add(first);
            shipment.WorkOrderGroups.Add(second);
            return shipment;
        }

        [Fact]
        public void TrailerLoadAndWindowCountAddUpEveryDropAndOnlyAPositiveCapacityLimitsTheLoad()
        {
            Shipment shipment = TwoDrops();

            shipment.SetActualTrailerCapacity();

            // 250.5 is the plain sum 120.5 + 80 + 50, so group quantities do not multiply the
            // weight.
            Assert.Equal(250.5, shipment.ActualTrailerCapacity);
            Assert.Equal(36, shipment.TotalWindowCount); // each unsplit group: its line's per-unit count times its quantity (2 x 3, 6 x 5)
            // With no TrailerCapacity set the shipment is not over capacity; at 200, the load of
            // 250.5 exceeds it.
            Assert.False(shipment.OverCapacity);
            shipment.TrailerCapacity = 200;
            Assert.True(shipment.OverCapacity);
        }

        [Fact]
        public void SerializedShipmentLoadsBackWithItsDropsAndTruck()
        {
            Shipment shipment = TwoDrops();
            shipment.Name = "Monday North";
            shipment.TruckObj = new Truck { Name = "T7" };

            Shipment loaded = new Shipment();
            // The round trip goes through a fresh Shipment, so every asserted value has to come
            // from the serialized text. That covers the name, ID, number, both groups with the
            // second's quantity, and the truck's name.
            loaded.LoadSerialization(shipment.GetSerialization());

            Assert.Equal("Monday North", loaded.Name);
            Assert.Equal(12, loaded.ID);
            Assert.Equal(4, loaded.ShipmentNumber);
            Assert.Equal(2, loaded.WorkOrderGroups.Count);
            Assert.Equal(5, loaded.WorkOrderGroups[1].Quantity);
            Assert.Equal("T7", loaded.TruckObj.Name);
        }
    }
}
