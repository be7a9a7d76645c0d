using WeltaRia.Data;

namespace WeltaRia.BusinessLogic
{
    /// <summary>What may be mulled at the chosen sites, as the product tree's inclusion filters take it.</summary>
    public static class MullingSiteInclusions
    {
        /// <summary>One filter a site: the window sets the standard inclusions allow on that side of the unit it is beside.</summary>
        public static StackingInclusionFilterList GetInclusionFilters(this MullingSiteList sites)
        {
            var filters = new StackingInclusionFilterList();
            foreach (MullingSite site in sites)
            {
                filters.Add(new StackingInclusionFilter
                {
                    Side = site.OnRight ? MullingSides.Right : MullingSides.Left,
                    UseStandardInclusionsTable = true,
                    ExistingWSID = site.Windowset.WSID,
                });
            }
            return filters;
        }
    }
}
