namespace ZALDETIA.EDMLCore
{
    /// <summary>The settings CoreRoutines reads models from the PK database with; its host sets them.</summary>
    public class CoreSettings
    {
        public static CoreSettings CurrentSystemSettings { get; set; } = new CoreSettings();

        public string ParadigmPlusDatabaseConnectionString { get; set; }
    }
}
