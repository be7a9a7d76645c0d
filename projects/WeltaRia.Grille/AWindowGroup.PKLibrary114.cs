using System;
using System.Collections.Generic;

namespace WeltaRia
{
    public abstract partial class AWindowGroup
    {
        /// <summary>The IDs of the additional lines a PK library made for the group.</summary>
        public List<Guid> AdditionalLinesIDs { get; set; } = new List<Guid>();

        /// <summary>The discounts the group's lines may take.</summary>
        public TormeVex.NameValue.clsNamefValueList AvailableDiscounts { get; set; } = new TormeVex.NameValue.clsNamefValueList();

        /// <summary>A new common, set up by the group's data access.</summary>
        public object GetCommonObject()
        {
            return DataAccess.GetCommonObject();
        }
    }

    public abstract partial class AVSACommon
    {
        /// <summary>The IDs of the additional lines a PK library made for the common.</summary>
        public List<Guid> AdditionalLinesIDs { get; set; } = new List<Guid>();
    }

    /// <summary>A list of commons.</summary>
    public class CommonList : List<AVSACommon>
    {
    }
}
