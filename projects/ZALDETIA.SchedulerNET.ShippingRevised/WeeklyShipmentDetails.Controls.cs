/*
 * Fills and preselects the weekly shipment panel's lists from enums, the data access object and
 * the configuration, then shows the record's values in the panel. Several lists raise change
 * events when they are set, so the order of steps matters. The load day is selected before the
 * zone, so the zone handler can build the shipment name from it. IndexOf maps a record's zone or
 * method ID to its position in the list.
 */
using System;
using System.Collections.Generic;
using System.Data;
using TormeVex;
using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET.ShippingRevised
{
    /// <summary>
    /// WeeklyShipmentDetails' InitializeControls, a piece written from its callers: its eight lists filled and set on the
    /// weekly shipment's values (a new one, with no load day yet, gets today as its load and ship days).
    /// </summary>
    public partial class WeeklyShipmentDetails
    {
        private void InitializeControls()
        {
            // Enum.GetValues lists the days in value order, Sunday (0) to Saturday (6), so each
            // day's list index equals its numeric value.
            foreach (DayOfWeek day in Enum.GetValues(typeof(DayOfWeek)))
            {
                cbxLoadDay.Items.Add(day);
                cbxShipDay.Items.Add(day);
                cbxReturnDay.Items.Add(day);
            }
            foreach (WeightType type in Enum.GetValues(typeof(WeightType)))
                cbxWeightType.Items.Add(type.ToString());
            foreach (ShippingZone zone in m_oDataAccess.GetShippingZones())
                cbxShippingZones.Items.Add(zone);
            foreach (ShippingMethod method in m_oDataAccess.GetShippingMethods())
                cbxShippingMethods.Items.Add(method);

            if (m_oConfig.BranchFiltering || m_oConfig.InternalShipments)
            {
                DataTable branches = m_oDataAccess.GetBranches();
                if (m_oConfig.BranchFiltering)
                {
                    // The user's parent branches, as the trailers' and the purchase order search's branch lists: the shipment's
                    // branch is the parent branch its work orders' locations are checked against.
                    DataTable shipping = m_oDataAccess.GetUserParentBranches(m_oUser.UserID).Tables[0];
                    // A blank row with BranchID 0 heads the list. ValidateInput rejects 0, so a
                    // shipment with no branch shows this row and must have a branch chosen before
                    // saving.
                    DataRow none = shipping.NewRow();
                    none["Name"] = string.Empty;
                    none["BranchID"] = 0;
                    shipping.Rows.InsertAt(none, 0);
                    cbxBranches.DataSource = shipping;
                    cbxBranches.DisplayMember = "Name";
                    cbxBranches.ValueMember = "BranchID";
                    cbxBranches.SelectedValue = m_oWeeklyShipment.BranchID;
                    cbxBranches.Visible = lblShippingBranch.Visible = true;
                }
                if (m_oConfig.InternalShipments)
                {
                    // Receiving locations come from all branches, not just the user's parent
                    // branches. A record whose ReceivingBranchID matches no row is left with
                    // nothing selected.
                    foreach (DataRow row in branches.Rows)
                    {
                        NameInt receiver = new NameInt { ID = Convert.ToInt32(row["BranchID"]), Name = Convert.ToString(row["Name"]) };
                        cbxReceivingLocation.Items.Add(receiver);
                        if (receiver.ID == m_oWeeklyShipment.ReceivingBranchID)
                            cbxReceivingLocation.SelectedItem = receiver;
                    }
                }
            }
            chkInternal.Visible = m_oConfig.InternalShipments;
            // Checking the box here runs chkInternal_CheckedChanged, which is what makes the
            // receiving location list visible.
            chkInternal.Checked = m_oConfig.InternalShipments && m_oWeeklyShipment.InternalShipmentStatus != InternalShipmentStatus.NotInternal;

            // A negative load day marks a new shipment, and both load and ship day then default to
            // today; a Wednesday, for example, gives index 3. The return day is always taken as
            // stored.
            bool isNew = m_oWeeklyShipment.LoadDay < 0;
            cbxLoadDay.SelectedIndex = isNew ? (int)DateTime.Today.DayOfWeek : m_oWeeklyShipment.LoadDay;
            cbxShipDay.SelectedIndex = isNew ? (int)DateTime.Today.DayOfWeek : m_oWeeklyShipment.ShipDay;
            cbxReturnDay.SelectedIndex = m_oWeeklyShipment.ReturnDay;
            cbxShippingZones.SelectedIndex = IndexOf(cbxShippingZones.Items, m_oWeeklyShipment.ShippingZone == null ? (Guid?)null : m_oWeeklyShipment.ShippingZone.ShippingZoneID, z => ((ShippingZone)z).ShippingZoneID);
            cbxShippingMethods.SelectedIndex = IndexOf(cbxShippingMethods.Items, m_oWeeklyShipment.ShippingMethod == null ? (Guid?)null : m_oWeeklyShipment.ShippingMethod.ShippingMethodID, m => ((ShippingMethod)m).ShippingMethodID);
            // Setting the weight type raises its SelectedIndexChanged handler, which writes the
            // same value back and raises Dirty.
            cbxWeightType.SelectedIndex = (int)m_oWeeklyShipment.WeightType;
            txtShipmentNumber.Text = m_oWeeklyShipment.ShipmentNumber.ToString();
            txtShipmentName.Text = m_oWeeklyShipment.Name;
            txtNotes.Text = m_oWeeklyShipment.Notes;
        }

        /// <summary>
        /// Returns the position of the first item whose ID equals ID, or -1 when ID is null or no
        /// item matches. A result of -1 leaves the list with no selection.
        /// </summary>
        private static int IndexOf(System.Collections.IList Items, Guid? ID, Func<object, Guid> GetID)
        {
            for (int i = 0; ID.HasValue && i < Items.Count; i++)
                if (GetID(Items[i]) == ID.Value)
                    return i;
            return -1;
        }
    }
}
