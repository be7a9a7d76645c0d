namespace ZALDETIA.SchedulerNET.Properties
{
    /// <summary>
    /// The scan screens' sounds and the invoice screens' toolbar images, which the tracking screens' copy of this
    /// class holds: both copies build into one assembly, where the schedule screens' copy stands for the class, so they
    /// are added to it here.
    /// </summary>
    internal partial class Resources
    {
        internal static System.IO.UnmanagedMemoryStream Ok
        {
            get { return ResourceManager.GetStream("Ok", Culture); }
        }

        internal static System.IO.UnmanagedMemoryStream Warning
        {
            get { return ResourceManager.GetStream("Warning", Culture); }
        }

        internal static System.Drawing.Bitmap XPInvoice
        {
            get { return (System.Drawing.Bitmap)ResourceManager.GetObject("XPInvoice", Culture); }
        }

        internal static System.Drawing.Bitmap XPInvoiceNext
        {
            get { return (System.Drawing.Bitmap)ResourceManager.GetObject("XPInvoiceNext", Culture); }
        }

        internal static System.Drawing.Bitmap XPPricing
        {
            get { return (System.Drawing.Bitmap)ResourceManager.GetObject("XPPricing", Culture); }
        }

        internal static System.Drawing.Bitmap XPSearch
        {
            get { return (System.Drawing.Bitmap)ResourceManager.GetObject("XPSearch", Culture); }
        }
    }
}
