namespace TormeVex
{
    /// <summary>
    /// This is the details for the charge your dealing with and the dimensional type.
    /// </summary>
    public enum InstallationDimensionType
    {
        /// <summary>
        /// None is 0, meaning no dimensional basis for the charge.
        /// </summary>
        None = 0,
        Length = 1,
        Area = 2,
    }
}
