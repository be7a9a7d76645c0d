namespace TormeVex.Quotation
{
    /// <summary>Whether a line item is installed and by whom; a part carries it onto its line item.</summary>
    public enum Installable
    {
        /// <summary>Installed with changes; its install line modifications say what was done. Not 0,
        /// which a line item that says nothing of its installation holds.</summary>
        ModifiedInstall = 3,
        /// <summary>The line that charges a master's installation; its quantity may be negative.</summary>
        InstallationLine = 4,
        ManufacturerInstalled,
    }
}
