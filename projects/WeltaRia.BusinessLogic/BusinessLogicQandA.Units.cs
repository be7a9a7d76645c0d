using System.Collections.Generic;

namespace WeltaRia.BusinessLogic
{
    public partial class BusinessLogicQandA
    {
        /// <summary>The set's windows, each followed by its sub units when IncludeSubUnits is set.</summary>
        private static IEnumerable<AWindow> EnumerateThroughUnits(AWindowset windowset, bool IncludeSubUnits)
        {
            foreach (AWindow window in windowset.Windows)
            {
                yield return window;
                if (IncludeSubUnits)
                    foreach (AWindow subUnit in window.SubUnits)
                        yield return subUnit;
            }
        }
    }
}
