namespace ZALDETIA.SchedulerNET.Properties
{
    /// <summary>The tracking views' toolbar image and the tracking window's crumb separator, which the tracking screens' copy of this class holds (a blank placeholder): both copies
    /// build into one assembly, where the schedule screens' copy stands for the class, so it is added to it here.</summary>
    internal partial class Resources
    {
        internal static System.Drawing.Bitmap XPInfo
        {
            get { return (System.Drawing.Bitmap)ResourceManager.GetObject("XPInfo", Culture); }
        }

        internal static System.Drawing.Bitmap XPArrowRightGrey
        {
            get { return (System.Drawing.Bitmap)ResourceManager.GetObject("XPArrowRightGrey", Culture); }
        }
    }
}
