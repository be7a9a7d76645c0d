using System;
using System.Data;
using TormeVex;
using TormeVex.NameValue;
using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET.ShippingRevised
{
    /// <summary>
    /// ShipmentDetails' InitializeControls, a piece written from its callers: its lists filled (statuses, zones by name, methods, weight types,
    /// drivers after a blank one, the shipping branches and receiving locations the configuration asks for); LoadInput then
    /// sets them on the shipment's values.
    /// </summary>
    public partial class ShipmentDetails
    {
        private void InitializeControls()
        {
            foreach (ShipmentStatus status in Enum.GetValues(typeof(ShipmentStatus)))
                cbxStatus.Items.Add(status.ToString());
            foreach (ShippingZone zone in m_alShippingZones)
                cbxShippingZones.Items.Add(zone.Name);
            foreach (ShippingMethod method in m_alShippingMethods)
                cbxShippingMethods.Items.Add(method);
            foreach (WeightType type in Enum.GetValues(typeof(WeightType)))
                cbxWeightType.Items.Add(type.ToString());
            m_alDrivers = new NameGUIDList { new NameGUID { ID = Guid.Empty, Name = string.Empty } };
            m_alDrivers.AddRange(m_oDataAccess.GetDrivers());
            cbxDriver.DisplayMember = "Name";
            foreach (NameGUID driver in m_alDrivers)
                cbxDriver.Items.Add(driver);

            if (m_oConfig.BranchFiltering || m_oConfig.InternalShipments)
            {
                DataTable branches = m_oDataAccess.GetBranches();
                if (m_oConfig.BranchFiltering)
                {
                    // The user's parent branches, as the trailers' and the purchase order search's branch lists: the shipment's
                    // branch is the parent branch its work orders' locations are checked against.
                    DataTable shipping = m_oDataAccess.GetUserParentBranches(m_clsAppObject.User.UserID).Tables[0];
                    DataRow none = shipping.NewRow();
                    none["Name"] = string.Empty;
                    none["BranchID"] = 0;
                    shipping.Rows.InsertAt(none, 0);
                    cbxBranches.DataSource = shipping;
                    cbxBranches.DisplayMember = "Name";
                    cbxBranches.ValueMember = "BranchID";
                }
                if (m_oConfig.InternalShipments)
                    foreach (DataRow row in branches.Rows)
                        cbxReceivingLocation.Items.Add(new NameInt { ID = Convert.ToInt32(row["BranchID"]), Name = Convert.ToString(row["Name"]) });
            }
            cbxBranches.Visible = lblShippingBranch.Visible = m_oConfig.BranchFiltering;
            chkInternal.Visible = m_oConfig.InternalShipments;
        }
    }
}
