namespace WeltaRia
{
    public partial class GlobalChangesParameters
    {
        public GlobalChangesParameters()
        {
        }

        /// <summary>The parameters read back from their serialization (the configurator's string entry point).</summary>
        public GlobalChangesParameters(string serialization)
        {
            LoadSerialization(serialization);
        }
    }

    public partial class GlobalChangesSeriesParameters
    {
        /// <summary>The parameters read back from their serialization (the configurator's string entry point).</summary>
        public GlobalChangesSeriesParameters(string serialization)
        {
            LoadSerialization(serialization);
        }
    }
}
