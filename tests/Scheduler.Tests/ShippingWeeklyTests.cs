/*
 * Checks the weekly shipment editor against the two shipping zones and the one shipping method,
 * which needs a trailer, that ScreenData supplies. The tests set controls on the opened screen,
 * call SaveInput, and read the shipment it built from the private m_oWeeklyShipment field by
 * reflection.
 */
using System;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using TormeVex;
using TormeVex.Scheduling;
using Xunit;
using ZALDETIA.SchedulerNET.ShippingRevised;

namespace ZALDETIA.SchedulerNET.Tests
{
    /// <summary>The weekly shipment editor's calls.</summary>
    public partial class ScreenData
    {
        public override ShippingZoneList GetShippingZones()
        {
            // Zones come back as North then Lakes, with new IDs on every call, so tests refer to
            // them by position or by name.
            return new ShippingZoneList { new ShippingZone { ShippingZoneID = Guid.NewGuid(), Name = "North" }, new ShippingZone { ShippingZoneID = Guid.NewGuid(), Name = "Lakes" } };
        }

        public override ShippingMethodList GetShippingMethods()
        {
            return new ShippingMethodList { new ShippingMethod { ShippingMethodID = Guid.NewGuid(), Name = "Truck", NeedTrailer = true } };
        }
    }

    /// <summary>Shipping's weekly shipment editor (AddWeeklyShipmentControl over WeeklyShipmentDetails and ShipmentTrailer).</summary>
    public partial class ScreenTests
    {
        [Fact]
        public void TheWeeklyShipmentIsNamedAfterItsLoadDayAndZoneAndTakesTheTrailerPicked()
        {
            // The only truck the trailer chooser lists; its capacity of 42000 becomes the
            // shipment's trailer capacity.
            m_oData.Trucks.Add(new Truck { ID = 1, Name = "T-48", Type = "Flatbed", Capacity = 42000, BranchID = 5, BranchName = "South" });
            Control screen = m_oWindow.OpenScreen("Shipping/Weekly Shipment");

            // Index 1 is Lakes, so the name becomes today's weekday followed by the zone, for
            // example "Monday Lakes" on a Monday.
            Find<ComboBox>(screen, "cbxShippingZones").SelectedIndex = 1;
            Assert.Equal(DateTime.Today.DayOfWeek + " Lakes", Find<TextBox>(screen, "txtShipmentName").Text);
            Find<TabControl>(screen, "tabShipment").SelectedIndex = 1;
            // Index 1 of the trailer combo box chooses an existing trailer, which must then be
            // picked in the chooser dialog whose first control lists the trucks.
            Find<ComboBox>(screen, "cbxSelectTrailer").SelectedIndex = 1;
            MessageBoxCloser.Answer(() => Find<Button>(screen, "btnChooseTrailer").PerformClick(), dialog =>
            {
                ((ListView)dialog.Controls[0]).Items[0].Selected = true;
                return DialogResult.OK;
            });
            Assert.Equal("T-48", Find<TextBox>(screen, "txtTrailerName").Text);

            Assert.True(((AddWeeklyShipmentControl)screen).SaveInput());
            WeeklyShipment shipment = (WeeklyShipment)typeof(AddWeeklyShipmentControl).GetField("m_oWeeklyShipment", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(screen);
            Assert.Equal(DateTime.Today.DayOfWeek + " Lakes", shipment.Name);
            // LoadDay holds the DayOfWeek number, from Sunday as 0 through Saturday as 6.
            Assert.Equal((int)DateTime.Today.DayOfWeek, shipment.LoadDay);
            Assert.Equal("T-48", shipment.TruckObj.Name);
            Assert.Equal(42000, shipment.TrailerCapacity);
        }

        [Fact]
        public void TheWeeklyShipmentListsItsShippingZonesByName()
        {
            ComboBox zones = Find<ComboBox>(m_oWindow.OpenScreen("Shipping/Weekly Shipment"), "cbxShippingZones");
            // The names keep the order in which they were returned; they are not sorted.
            Assert.Equal(new[] { "North", "Lakes" }, zones.Items.Cast<object>().Select(zones.GetItemText));
        }

        [Fact]
        public void TheWeeklyShipmentIsNotSavedWhileAnExistingTrailerIsChosenButNonePicked()
        {
            Control screen = m_oWindow.OpenScreen("Shipping/Weekly Shipment");
            Find<ComboBox>(screen, "cbxSelectTrailer").SelectedIndex = 1;

            bool saved = true;
            // Run returns the message shown while SaveInput runs. saved starts true, so the
            // assertion below proves that SaveInput returned false.
            string said = MessageBoxCloser.Run(() => saved = ((AddWeeklyShipmentControl)screen).SaveInput());

            Assert.False(saved);
            Assert.Equal("Please select an exisiting truck to continue...", said);
            WeeklyShipment shipment = (WeeklyShipment)typeof(AddWeeklyShipmentControl).GetField("m_oWeeklyShipment", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(screen);
            // The refused save leaves no truck on the shipment.
            Assert.Null(shipment.TruckObj);
        }
    }
}
