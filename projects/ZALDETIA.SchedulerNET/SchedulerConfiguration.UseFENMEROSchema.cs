namespace ZALDETIA.SchedulerNET
{
    /// <summary>The settings the scheduler's code reads that the configuration file part does not hold.</summary>
    public partial class SchedulerConfiguration
    {
        /// <summary>
        /// Whether the scheduler tables use the FENMERO schema (integer work order and part IDs)
        /// rather than the older one (Guid IDs): true when a FENMERO connection string is configured.
        /// </summary>
        public bool UseFENMEROSchema
        {
            get { return !string.IsNullOrEmpty(FENMEROConnectionString); }
        }

        /// <summary>The quoting (Braberen) database, which is the ParadigmPlus database.</summary>
        public string BraberenConnectionString
        {
            get { return ParadigmPlusConnectionString; }
        }

        /// <summary>Whether the quoting database has the latest schema (compressed header and
        /// small date columns); false for the older one.</summary>
        public bool SwitchToLatestBraberenDBSchemaVersion { get; set; }

        /// <summary>
        /// The assembly's path in the backslash form the folder code cuts at; under Mono the
        /// path comes with slashes, and MONO_IOMAP opens the backslash form.
        /// </summary>
        private static string AssemblyLocation
        {
            get { return typeof(SchedulerConfiguration).Assembly.Location.Replace('/', '\\'); }
        }
    }
}
