namespace ZALDETIA.ApplicationConfiguration
{
    /// <summary>The archive data an ArchiveConfiguraton connection string is asked for.</summary>
    public enum ArchiveDatabaseType
    {
        eArchiveQuote,
        eArchiveScans,
        eArchiveProductStructure,

        BrabeRen,
        CalnoVio,
        TrackPoint,
        FENMERO
    }
}
