/*
 * Carries one found part's identity, catalogue placement, lifecycle dates and stock flag, together
 * with the number of the parts database it was read from.
 */
using System;

namespace ZALDETIA.PartsConfigurator.Data
{
    /// <summary>One row of a part search.</summary>
    public class PartSearchResult
    {
        public PartSearchResult(int additionalDatabaseID)
        {
            AdditionalDatabaseID = additionalDatabaseID;
        }

        /// <summary>
        /// Set only through the constructor, so the database a row came from cannot change once the
        /// row exists.
        /// </summary>
        public int AdditionalDatabaseID { get; private set; }
        public int ID { get; set; }
        public string PartNumber { get; set; }
        public string Description { get; set; }
        public string Brand { get; set; }
        public string Catalog { get; set; }
        public string Product { get; set; }
        public string StyleShape { get; set; }
        public DateTime AvailableDate { get; set; }
        public DateTime EndManufactureDate { get; set; }
        public DateTime ObsoleteDate { get; set; }
        public bool? Stock { get; set; }
    }
}
