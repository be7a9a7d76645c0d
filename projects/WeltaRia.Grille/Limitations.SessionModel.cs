namespace WeltaRia
{
    public partial class Limitations
    {
        /// <summary>Which data access a user limitation was raised from (the session's favorite conversion messages).</summary>
        public LimitationSources LimitationSource { get; set; }
    }
}
