using ZALDETIA.Controls.RenderControl.Primes;

namespace WeltaRia.BusinessLogic
{
    public enum StackingPointStatus
    {
        Available,
        Selected,
    }

    /// <summary>A point of the lower window set that a stacked unit can align to, with the drawing that shows it.</summary>
    public class StackingPoint
    {
        public PrimeContainer PC { get; set; }
        public StackingPointStatus Status { get; set; }
    }
}
