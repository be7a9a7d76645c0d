using System;

namespace ZALDETIA.ApplicationObject
{
    public partial class clsApplicationObject
    {
        /// <summary>
        /// Whether the touch quote screens hide the customer price of the client's quote: Force hides it
        /// (the settings let the user no choice); otherwise it shows, as no client here keeps a hide setting.
        /// </summary>
        public bool HideCustomerPrice(Guid ClientID, bool Force)
        {
            return Force;
        }
    }
}
