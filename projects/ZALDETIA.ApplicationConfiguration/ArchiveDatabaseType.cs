namespace ZALDETIA.ApplicationConfiguration
{
    /// <summary>The archive data an ArchiveConfiguraton connection string is asked for.</summary>
    public enum ArchiveDatabaseType
    {
        BrabeRen,
        CalnoVio,
        TrackPoint,
        FENMERO,
        eArchiveQuote,
        eArchiveScans,
        eArchiveProductStructure
    }
}
