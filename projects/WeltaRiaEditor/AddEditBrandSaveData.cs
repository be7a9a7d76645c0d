/*
 * Carries the values gathered when adding or editing one brand as plain settable properties, using
 * BrandStatus from the imported brands namespace; it has no logic or checks of its own.
 */
using TormeVex.Brands;

namespace WeltaRiaEditor
{
    public class AddEditBrandSaveData
    {
        public int BrandID { get; set; }
        public string BackendName { get; set; }
        public string DisplayName { get; set; }
        public string DatabaseName { get; set; }
        public BrandStatus BrandStatus { get; set; }
        public string BrandDescription { get; set; }
        public string ProductTreeImageLocation { get; set; }
        public string InfoLinkIconURL { get; set; }
        public string InfoLinkURL { get; set; }
        public string InfoLinkToolTipMessage { get; set; }
        public string PKVendorEmailAddresses { get; set; }
        /// <summary>
        /// A bool carried next to PKVendorEmailAddresses; nothing here ties the two together, so
        /// each must be set separately.
        /// </summary>
        public bool ShouldSaveEmailAddress { get; set; }
        public string PKVendorBackendName { get; set; }
    }
}
