using System.Collections.Generic;
using TormeVex.NameValue;

namespace ZALDETIA.StockUnitManagement
{
    /// <summary>
    /// A list of pricing differences found between two sets of modifiers.
    /// </summary>
    public class PricingErrorList : List<PricingError>
    {
        /// <summary>
        /// Constructs a new, empty pricing error list
        /// </summary>
        public PricingErrorList() { }

        /// <summary>
        /// Constructs a new, empty pricing error list with an initial capacity.
        /// </summary>
        /// <param name="capacity">The number of entries allotted initially.</param>
        public PricingErrorList(int capacity) : base(capacity) { }

        /// <summary>
        /// Constructs a list of pricing errors from the given IEnumerable.
        /// </summary>
        /// <param name="e">The IEnumerable, such as a List(), that can supply the pricing errors.</param>
        public PricingErrorList(IEnumerable<PricingError> e) : base(e) { }

        /// <summary>
        /// Reports a total difference, then each old modifier that was removed or changed in value,
        /// then each new modifier that was added, in that order. Values within one cent of each
        /// other count as equal.
        /// </summary>
        public void AddDifferences(clsNameValueVisibleList OldMods, clsNameValueVisibleList NewMods)
        {
            // cents, basically
            const double allowedDifference = 0.01;

            clsNameValueVisible[] modOrder1, modOrder2;
            // modOrder1 is indexed like OldMods and holds the matching new modifier or null;
            // modOrder2 is indexed like NewMods and is non-null where an old modifier matched.
            SharedFunctions.MapModifiers(OldMods, NewMods, out modOrder1, out modOrder2);

            double oldTotal = OldMods.TotalAmount;
            double newTotal = NewMods.TotalAmount;

            // The total is compared separately, so a changed total is reported even when every
            // modifier matches. For example, 10.00 against 10.005 is not reported.
            if (!CommonLibrary.GeneralMath.EqualWithinTolerance(oldTotal, newTotal, allowedDifference))
                Add(new PricingError(PricingErrorTypes.DifferentTotal, newTotal, oldTotal, ""));

            for (int i = 0; i < OldMods.Count; i++)
            {
                clsNameValueVisible obj = OldMods[i];
                clsNameValueVisible newObj = modOrder1[i];

                // A missing match is reported as removed, with a new value of 0 and the old value
                // carried over.
                if (newObj == null)
                    Add(new PricingError(PricingErrorTypes.RemovedMod, 0, obj.ValueD, obj.DisplayName));
                else if (!CommonLibrary.GeneralMath.EqualWithinTolerance(obj.ValueD, newObj.ValueD, allowedDifference))
                    Add(new PricingError(PricingErrorTypes.DifferentModValue, newObj.ValueD, obj.ValueD, newObj.DisplayName));
            }

            for (int i = 0; i < NewMods.Count; i++)
            {
                // Only unmatched new modifiers are reported here; matched ones were already
                // compared in the loop above.
                if (modOrder2[i] != null) continue;
                clsNameValueVisible obj = NewMods[i];
                Add(new PricingError(PricingErrorTypes.AddedMod, obj.ValueD, 0, obj.DisplayName));
            }
        }
    }
}
