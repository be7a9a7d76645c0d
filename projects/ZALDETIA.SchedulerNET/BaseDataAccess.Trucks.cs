using System;
using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>The scheduler data access's calls of the trailer screen (ZALDETIA.SchedulerNET.ShippingRevised's TrailerControl).</summary>
    public partial class BaseDataAccess
    {
        /// <summary>The trailers of the branch ("0": of every branch).</summary>
        public virtual TruckList GetAllTrucks(string BranchID)
        {
            TruckList trucks = new TruckList();
            trucks.AddRange(FillList<Truck>(Query("GetAllTrucks", "@BranchID", Convert.ToInt32(BranchID))));
            return trucks;
        }

        /// <summary>Adds the trailer (ID 0, which then takes its new ID) or saves its changes.</summary>
        public virtual void AddSmartTruck(Truck Truck)
        {
            Truck.ID = Convert.ToInt32(Scalar("AddSmartTruck", "@ID", Truck.ID, "@Name", Truck.Name, "@VinNumber", Truck.VinNumber, "@PlateNumber", Truck.PlateNumber,
                "@Size", Truck.Size, "@Type", Truck.Type, "@Capacity", Truck.Capacity, "@AreaCapacity", Truck.AreaCapacity, "@BranchID", Truck.BranchID));
        }

        public virtual void DeleteTruck(Truck Truck)
        {
            Execute("DeleteTruck", "@ID", Truck.ID);
        }
    }
}
