namespace WeltaRia
{
    public abstract partial class AVSAWrapping
    {
        /// <summary>The wrapping's drawing: the layers its drawing logic adds (its dimension lines).</summary>
        public ZALDETIA.Controls.RenderControl.Primes.PrimeContainer oPC { get; set; } = new ZALDETIA.Controls.RenderControl.Primes.PrimeContainer();
    }
}
