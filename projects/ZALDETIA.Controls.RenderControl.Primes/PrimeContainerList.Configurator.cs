using System.Collections;

namespace ZALDETIA.Controls.RenderControl.Primes
{
    /// <summary>The prime containers of one drawing, as a window group gives them.</summary>
    [System.Serializable]
    public class PrimeContainerList : ArrayList
    {
        public PrimeContainerList()
        {
        }

        public PrimeContainerList(ICollection primeContainers) : base(primeContainers)
        {
        }
    }
}
