using System;
using System.Collections.Generic;
namespace ZALDETIA.IDataAccess
{
    public class LineLoadingOptions
    {
        public bool SkipLoadingUnitDrawings { get; set; }
        public bool LoadUnitConfigurations { get; set; }
        /// <summary>Whether the quote is locked for this user as it loads.</summary>
        public bool CheckLocking { get; set; }
        /// <summary>Whether the quote loads without its lines (they are read later).</summary>
        public bool LoadQuoteWithoutLines { get; set; }

    }
}
