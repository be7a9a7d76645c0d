namespace WeltaRia
{
    public partial class GrilleBar
    {
        /// <summary>What the window drawing draws of the bar.</summary>
        public ZALDETIA.Controls.RenderControl.Primes.PrimeContainer oPC { get; set; } = new ZALDETIA.Controls.RenderControl.Primes.PrimeContainer();
    }
}
