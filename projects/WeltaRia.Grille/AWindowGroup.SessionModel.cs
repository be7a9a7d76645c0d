using System.Collections.Generic;

namespace WeltaRia
{
    public abstract partial class AWindowGroup
    {
        /// <summary>The number of the line the group is configured for.</summary>
        public int BaseNumber { get; set; }
        /// <summary>Set while the group's unit is being replaced by another product.</summary>
        public bool ChangingUnit { get; set; }
        /// <summary>Set while a unit of the group is being deleted.</summary>
        public bool DeletingUnit { get; set; }
        /// <summary>Set while a window set is being stacked beside the group's units.</summary>
        public bool StackingInProgress { get; set; }
        /// <summary>Whether the line's special order was approved once (it stays so while the line is edited).</summary>
        public bool OnceSpecialOrderApproved { get; set; }

        /// <summary>The group's mulled groups (the same list as mullWindowGroups).</summary>
        public List<AMullWindowGroup> aMullWindowGroups
        {
            get { return mullWindowGroups; }
        }

        /// <summary>The group's text with its brand's PK version, without regrouping its mulls.</summary>
        public WindowGroupCloneSnapshot GetSnapshotForClone()
        {
            return new WindowGroupCloneSnapshot(GetSerialization(false, false, DataAccess.PKVersion, new WebServicesCommon.PKSerializationParams()),
                DataAccess.CurrentBrandID);
        }

        public int WindowCount()
        {
            return GetAllWindows().Count;
        }
    }
}
