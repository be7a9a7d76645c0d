namespace WeltaRia
{
    public partial class AfterRegenerateMullsParameters
    {
        /// <summary>The window group whose mulls were regenerated.</summary>
        public AWindowGroup WindowGroup { get; set; }
    }
}
