using System;
using System.Collections.Generic;

namespace TormeVex.StockUnits
{
    /// <summary>
    /// Filters and paging of a stock unit search. The search writes RecordCount and TotalPages
    /// back.
    /// </summary>
    public class StockUnitDescriptionSearchOptions
    {
        /// <summary>Null means no brand filter; an empty array finds nothing.</summary>
        public int[] BrandIDs { get; set; }
        public ClientInfo ClientInfo { get; set; }
        /// <summary>When set, these parents are searched instead of the client's own parents.</summary>
        public List<Guid> ParentClientOverrides { get; set; }
        public bool ParentClientSKUs { get; set; }
        public int SKULevel { get; set; }
        public bool IncludeStockUnitClientOverrides { get; set; }
        public bool OnlyIncludeActive { get; set; }
        public bool OnlyReturnEffectiveDatePassingUnits { get; set; }
        public string Token { get; set; }
        public string SKUNumber { get; set; }
        public string LineDescription { get; set; }
        public bool FullTextSearch { get; set; }
        /// <summary>1-based page; paging is on when both it and PageSize are above 0.</summary>
        public int PageNumber { get; set; }
        public int PageSize { get; set; }
        public int RecordCount { get; set; }
        public int TotalPages { get; set; }

        public bool UsePaging()
        {
            return PageNumber > 0 && PageSize > 0;
        }

        /// <summary>The page count is worked out until a search has set it.</summary>
        public bool SetTotalPages()
        {
            return TotalPages == 0;
        }
    }
}
