using System.Collections.Generic;
using System.Linq;

namespace TormeVex
{
    public partial class AppliedPromotionList
    {
        /// <summary>The IDs of the promotions, each once.</summary>
        public List<int> GetPromotionIDs()
        {
            return this.Select(promotion => promotion.PromotionID).Distinct().ToList();
        }
    }
}
