using System.Collections.Generic;

namespace WeltaRia
{
    /// <summary>Sub-units of a unit (sashes, glass, panels...).</summary>
    public partial class SubUnitList : WindowList
    {
        /// <summary>The sub-units of that kind, in order.</summary>
        public WindowList GetByType(SubUnitTypes SubUnitType)
        {
            WindowList found = new WindowList();
            foreach (AWindow subUnit in this)
                if (subUnit.SubUnitType == SubUnitType)
                    found.Add(subUnit);
            return found;
        }
    }
}
