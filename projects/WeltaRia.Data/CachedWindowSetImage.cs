/*
 * Plain data holder for one cached window set image, with its bytes, order, owning window set ID,
 * name and info link fields.
 */
namespace WeltaRia.Data
{
    /// <summary>A window set's images as cached.</summary>
    public class CachedWindowSetImage : WeltaRia.IInfoLinkEntity
    {

        public byte[] ImageBytes { get; set; }

        public int Order { get; set; }

        /// <summary>
        /// Ties the image to the window set it belongs to.
        /// </summary>
        public int WindowSetID { get; set; }

        public string Name { get; set; }

        public string InfoLinkIconURL { get; set; }

        public string InfoLinkToolTipMessage { get; set; }

        public string InfoLinkURL { get; set; }
    }
}
