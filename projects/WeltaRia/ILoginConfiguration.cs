namespace WeltaRia
{
    /// <summary>
    /// The settings a tool's sign-in reads from its configuration: whether a version mismatch only warns.
    /// </summary>
    public interface ILoginConfiguration
    {
        bool VersionValidationIsHardWarning { get; }
    }
}
