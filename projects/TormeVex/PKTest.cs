/*
 * Holds one PK test's stored data: its identity and group, PK version and brand, prices with
 * modifier lists for list, customer and dealer prices, and the zipped unit configuration, drawing
 * and BOM bytes that the PKTesting part exposes as text. It also carries the configurator context,
 * the line's attributes and the nomenclature test data.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public partial class PKTest
    {
        public double DealerPrice { get; set; }
        /// <summary>
        /// None of the modifier lists has an initializer, so each stays null until it is set.
        /// </summary>
        public PKTestPriceModList DealerDiscounts { get; set; }

        public int PKTestID { get; set; }
        public string Name { get; set; }
        public double Price { get; set; }
        public int PKTestGroupID { get; set; }
        public string PKTestGroupName { get; set; }
        public int PKVersion { get; set; }
        public int MaxRunTime { get; set; }
        public double PriceCustomer { get; set; }
        public int BrandID { get; set; }
        public bool EDIImported { get; set; }
        public string WidthDisplayName { get; set; }
        public string HeightDisplayName { get; set; }
        public PKTestPriceModList PriceMods { get; set; }
        /// <summary>
        /// Zipped form of UnitConfiguration; that property zips and unzips through this one, and
        /// null stays null in both directions.
        /// </summary>
        public byte[] UnitConfigurationNative { get; set; }
        public bool SyncPrice { get; set; }
        public string Comment { get; set; }
        /// <summary>
        /// Zipped BOM text, read and written through the BOM property.
        /// </summary>
        public byte[] BOMNative { get; set; }
        /// <summary>
        /// Zipped drawing text, read and written through the Drawing property.
        /// </summary>
        public byte[] DrawingNative { get; set; }
        public string ProductCode { get; set; }
        public int PartNumber { get; set; }
        public bool BOMOverRide { get; set; }
        /// <summary>
        /// Null when the test has no baseline session.
        /// </summary>
        public int? BaselineSessionID { get; set; }
        public TormeVex.WebConfiguratorContext ConfiguratorContext { get; set; }
        public Guid ClientID { get; set; }
        public string QASnapshot { get; set; }
        public PKTestPriceModList PriceModsCustomer { get; set; }
        public NameValue.clsNameValueList LinePKAttributes { get; set; }
        public NomenclaturePKTestResultData NomenclaturePKTestData { get; set; }

    }
}
