using System.Collections.Generic;

namespace WeltaRia.BusinessLogic
{
    /// <summary>Mulling sites a unit is added at, in the order they were offered.</summary>
    public class MullingSiteList : List<MullingSite>
    {
        public MullingSiteList()
        {
        }

        public MullingSiteList(IEnumerable<MullingSite> sites) : base(sites)
        {
        }
    }
}
