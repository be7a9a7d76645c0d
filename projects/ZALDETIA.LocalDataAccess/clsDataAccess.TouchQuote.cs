using System;

namespace ZALDETIA.LocalDataAccess
{
    public partial class clsDataAccess
    {
        /// <summary>
        /// The touch quote screens' look for the user (title bar colour, its hash, unbranded and branded watermarks),
        /// which the server keeps: the local store keeps none, so all are null and the screen takes its defaults (as the PK test harness shows).
        /// </summary>
        public void LoadTouchQuoteUIConfiguration(Guid UserID, out string TitleBarColor, out string Hash, out byte[] UnbrandedWatermark, out byte[] BrandedWatermark)
        {
            TitleBarColor = null;
            Hash = null;
            UnbrandedWatermark = null;
            BrandedWatermark = null;
        }
    }
}
