/*
 * Holds one stock unit with its current version: its SKU and number, client, level, configurator
 * type, brand, descriptions, configuration bytes and their hash, notes, effective range, status
 * and line within a parent.
 */
using System;

namespace TormeVex.StockUnits
{
    /// <summary>
    /// A stock unit row (StockUnits with its StockUnitVersions version). DateTime.MinValue means no
    /// effective date.
    /// </summary>
    public partial class StockUnit
    {
        public int SKUID { get; set; }
        public Guid MigrationID { get; set; }
        public string SKUNumber { get; set; }
        public Guid ClientID { get; set; }
        public int StockUnitLevel { get; set; }
        /// <summary>
        /// Stored as an int, where StockUnitConfiguratorTypes.LineItem is 0.
        /// </summary>
        public int ConfiguratorType { get; set; }
        public int BrandID { get; set; }
        public string Token { get; set; }
        public string OriginalDescription { get; set; }
        public string OverrideDescription { get; set; }
        /// <summary>
        /// Clone is a memberwise copy, so the copy and the original share this one array.
        /// </summary>
        public byte[] UnitConfigurationComp { get; set; }
        public string UnitConfigHashCode { get; set; }
        public int UnitConfigHashCodeCheckDigit { get; set; }
        public string Notes { get; set; }
        public string ReferenceDrawing { get; set; }
        public DateTime LastModified { get; set; }
        public DateTime EffectiveFrom { get; set; }
        public DateTime EffectiveTo { get; set; }
        public int Version { get; set; }
        public string IntegrationID { get; set; }
        /// <summary>
        /// A new unit starts Active unless a caller sets another status.
        /// </summary>
        public StockUnitStatuses Status { get; set; } = StockUnitStatuses.Active;
        /// <summary>Line of the unit within its parent unit.</summary>
        public int LineNumber { get; set; }
        public bool HideInSKUManagement { get; set; }
        public bool HideInSKUConfigurator { get; set; }
    }
}
