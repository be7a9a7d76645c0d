namespace ZALDETIA.SchedulerNET.Properties
{
    /// <summary>
    /// The scan screens' sounds, which 283's copy of this class holds: the parts build as one
    /// assembly, where 082's copy stands for the class, so they are added to it here.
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
    }
}
