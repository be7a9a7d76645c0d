namespace ZALDETIA.SchedulerNET.Properties
{
    /// <summary>The images the scheduler's screens use beyond those of part 082's resource class; all images are blank placeholders.</summary>
    internal partial class Resources
    {
        internal static global::System.Drawing.Bitmap Warning
        {
            get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("Warning"); }
        }

        internal static global::System.Drawing.Bitmap XPArrowRightGrey
        {
            get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("XPArrowRightGrey"); }
        }

        internal static global::System.Drawing.Bitmap Ok
        {
            get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("Ok"); }
        }

        internal static global::System.Drawing.Bitmap XPSearch
        {
            get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("XPSearch"); }
        }

        internal static global::System.Drawing.Bitmap XPInvoiceNext
        {
            get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("XPInvoiceNext"); }
        }

        internal static global::System.Drawing.Bitmap XPInvoice
        {
            get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("XPInvoice"); }
        }

        internal static global::System.Drawing.Bitmap XPInfo
        {
            get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("XPInfo"); }
        }

        internal static global::System.Drawing.Bitmap XPArrowUp
        {
            get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("XPArrowUp"); }
        }

        internal static global::System.Drawing.Bitmap XPArrowDown
        {
            get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("XPArrowDown"); }
        }
    }
}
