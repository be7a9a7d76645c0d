using System;
using ZALDETIA.SchedulerNET;

namespace ZALDETIA.InventoryManager
{
    /// <summary>A container (bin, rack, cart) at a location that items are kept in; containers can
    /// be nested in a parent container.</summary>
    public class Container : ICloneable
    {
        public Container()
        {
        }

        /// <summary>A container of the configuration's schema (its IDs are the same either way).</summary>
        public Container(SchedulerConfiguration SchedulerConfig)
        {
        }

        public int ContainerID { get; set; }
        public string ContainerCode { get; set; } = string.Empty;
        public string Description { get; set; } = string.Empty;
        public int ContainerTypeID { get; set; }
        public string ContainerTypeName { get; set; } = string.Empty;
        public int LocationID { get; set; }
        public string LocationName { get; set; } = string.Empty;
        public string BranchName { get; set; } = string.Empty;
        public int ParentContainerID { get; set; }
        public string ParentContainerCode { get; set; } = string.Empty;
        public int ParentID { get { return ParentContainerID; } set { ParentContainerID = value; } }
        public string ParentCode { get { return ParentContainerCode; } set { ParentContainerCode = value; } }
        public DateTime DateCreated { get; set; }
        public bool IsActive { get; set; } = true;
        public bool Internal { get; set; }
        public double QtyOnHand { get; set; }

        public virtual object Clone()
        {
            return MemberwiseClone();
        }

        public override string ToString()
        {
            return ContainerCode;
        }
    }
}
