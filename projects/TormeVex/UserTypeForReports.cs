namespace TormeVex
{
    /// <summary>The users a report is for (the ManufacturerOnly column); stored as an int.</summary>
    public enum UserTypeForReports
    {
    }
}
