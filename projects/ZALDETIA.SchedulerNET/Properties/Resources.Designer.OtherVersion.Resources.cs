namespace ZALDETIA.SchedulerNET.Properties
{
    /// <summary>
    /// A strongly-typed resource class, for looking up localized strings, etc.
    /// </summary>
    [System.CodeDom.Compiler.GeneratedCode("System.Resources.Tools.StronglyTypedResourceBuilder", "15.0.0.0")]
    [System.Diagnostics.DebuggerNonUserCode]
    internal class Resources
    {
        private static System.Resources.ResourceManager resourceMan;

        private static System.Globalization.CultureInfo resourceCulture;

        internal Resources()
        {
        }

        /// <summary>
        /// Returns the cached ResourceManager instance used by this class.
        /// </summary>
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static System.Resources.ResourceManager ResourceManager
        {
            get
            {
                if (resourceMan == null)
                {
                    resourceMan = new System.Resources.ResourceManager("ZALDETIA.SchedulerNET.Properties.Resources", typeof(Resources).Assembly);
                }
                return resourceMan;
            }
        }

        /// <summary>
        /// Overrides the current thread's CurrentUICulture property for all
        /// resource lookups using this strongly typed resource class.
        /// </summary>
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static System.Globalization.CultureInfo Culture
        {
            get { return resourceCulture; }
            set { resourceCulture = value; }
        }

        internal static System.IO.UnmanagedMemoryStream Ok
        {
            get { return ResourceManager.GetStream("Ok", resourceCulture); }
        }

        internal static System.IO.UnmanagedMemoryStream Warning
        {
            get { return ResourceManager.GetStream("Warning", resourceCulture); }
        }

        internal static System.Drawing.Bitmap XPArrowRightGrey
        {
            get { return (System.Drawing.Bitmap)ResourceManager.GetObject("XPArrowRightGrey", resourceCulture); }
        }

        internal static System.Drawing.Bitmap XPChecked
        {
            get { return (System.Drawing.Bitmap)ResourceManager.GetObject("XPChecked", resourceCulture); }
        }

        internal static System.Drawing.Bitmap XPClear
        {
            get { return (System.Drawing.Bitmap)ResourceManager.GetObject("XPClear", resourceCulture); }
        }

        internal static System.Drawing.Bitmap XPDelete
        {
            get { return (System.Drawing.Bitmap)ResourceManager.GetObject("XPDelete", resourceCulture); }
        }

        internal static System.Drawing.Bitmap XPEdit
        {
            get { return (System.Drawing.Bitmap)ResourceManager.GetObject("XPEdit", resourceCulture); }
        }

        internal static System.Drawing.Bitmap XPHistory
        {
            get { return (System.Drawing.Bitmap)ResourceManager.GetObject("XPHistory", resourceCulture); }
        }

        internal static System.Drawing.Bitmap XPInfo
        {
            get { return (System.Drawing.Bitmap)ResourceManager.GetObject("XPInfo", resourceCulture); }
        }

        internal static System.Drawing.Bitmap XPInvoice
        {
            get { return (System.Drawing.Bitmap)ResourceManager.GetObject("XPInvoice", resourceCulture); }
        }

        internal static System.Drawing.Bitmap XPInvoiceNext
        {
            get { return (System.Drawing.Bitmap)ResourceManager.GetObject("XPInvoiceNext", resourceCulture); }
        }

        internal static System.Drawing.Bitmap XPPaperwork
        {
            get { return (System.Drawing.Bitmap)ResourceManager.GetObject("XPPaperwork", resourceCulture); }
        }

        internal static System.Drawing.Bitmap XPPricing
        {
            get { return (System.Drawing.Bitmap)ResourceManager.GetObject("XPPricing", resourceCulture); }
        }

        internal static System.Drawing.Bitmap XPPrintedFlag
        {
            get { return (System.Drawing.Bitmap)ResourceManager.GetObject("XPPrintedFlag", resourceCulture); }
        }

        internal static System.Drawing.Bitmap XPRefresh
        {
            get { return (System.Drawing.Bitmap)ResourceManager.GetObject("XPRefresh", resourceCulture); }
        }

        internal static System.Drawing.Bitmap XPSearch
        {
            get { return (System.Drawing.Bitmap)ResourceManager.GetObject("XPSearch", resourceCulture); }
        }
    }
}
