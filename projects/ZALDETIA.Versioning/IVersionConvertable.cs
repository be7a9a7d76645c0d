namespace ZALDETIA.Versioning
{
    /// <summary>An object whose serialization can be written for an earlier version of its reader.</summary>
    public interface IVersionConvertable
    {
        string ConversionData { get; }

        string VersioningName { get; }

        int VersioningNumber { get; }

        void ConvertToPreviousVersion(int? previousVersion);

        string GetVersionedSerialization();

        string GetVersionedSerialization(int? version);

        void RevertFromPreviousConversion(int? previousVersion);
    }
}
