using System.Collections;
using System.IO;
using TormeVex;
using TormeVex.ProductGroups;
using System;
using System.Collections.Generic;

namespace WeltaRia
{
    /// <summary>The tip-to-tip measurements with their names.</summary>
    public partial class TipToTipTypesWrapperList : List<TipToTipTypesWrapper>, ICloneable
    {
        /// <summary>A copy with copies of the wrappers, so renaming one leaves the other list as it was.</summary>
        public object Clone()
        {
            TipToTipTypesWrapperList copy = new TipToTipTypesWrapperList();
            foreach (TipToTipTypesWrapper wrapper in this)
            {
                copy.Add(new TipToTipTypesWrapper { TipToTipType = wrapper.TipToTipType, Name = wrapper.Name });
            }
            return copy;
        }
    }
}
