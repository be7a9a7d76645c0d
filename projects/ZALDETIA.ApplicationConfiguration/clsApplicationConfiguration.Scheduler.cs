namespace ZALDETIA.ApplicationConfiguration
{
    /// <summary>The settings the scheduler's tracking and rework screens read.</summary>
    public partial class clsApplicationConfiguration
    {
        /// <summary>Whether an assembly is listed with its description after its name.</summary>
        public bool ShowAssemblyDescription { get; private set; }
    }
}
