using TormeVex;
using TormeVex.NameValue;
using TormeVex.Quotation;
using TormeVex.StockUnits;

namespace ZALDETIA.CallOldParadigm
{
    /// <summary>
    /// Options for updating a line after a stock unit PK change.
    /// </summary>
    public class CallConfiguratorUpdateStockUnitPKParams
    {
        /// <summary>
        /// Used when editing a line item (not a quickstart)
        /// </summary>
        public clsLineItemMaster LineItemMaster { get; set; }

        /// <summary>
        /// The Changes xml that is passed to the configurator.
        /// </summary>
        public string ChangesXml { get; set; }

        /// <summary>
        /// If the configurator type is passed in, do not choose it for the classic vs new vs assessment combination
        /// </summary>
        public ConfiguratorTypes? ParentConfiguratorType { get; set; }

        public StockUnitHashCodeList HashCodes { get; set; }

        /// <summary>
        /// This is a list of the price mods that should be overrriden on the line. The items in the Visible list 
        /// will be guaranteed to be used on the line if possible. Items you want to remove can be set to NotVisible.
        /// </summary>
        public clsNameValueVisibleList[] OverridePriceModsPerLine { get; set; }

        /// <summary>
        /// The value stays null unless a vendor is given.
        /// </summary>
        public int? PKVendorID { get; set; }

        public CallConfiguratorUpdateStockUnitPKParams()
        {
            this.Reset();
        }

        /// <summary>
        /// Reset clears all six properties.
        /// </summary>
        public void Reset()
        {
            this.LineItemMaster = null;
            this.ChangesXml = string.Empty;
            this.ParentConfiguratorType = null;
            this.HashCodes = null;
            this.OverridePriceModsPerLine = null;
            this.PKVendorID = null;
        }
    }
}
