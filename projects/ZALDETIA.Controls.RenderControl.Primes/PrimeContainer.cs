using System.Collections;
using System.Drawing;

namespace ZALDETIA.Controls.RenderControl.Primes
{
    /// <summary>
    /// A drawing: primitives of its own and its layers. Limits covers both.
    /// </summary>
    public class PrimeContainer
    {
        public ArrayList oPrimes = new ArrayList();
        public ArrayList oLayers = new ArrayList();

        public void AddPrime(IDrawItems Prime)
        {
            oPrimes.Add(Prime);
        }

        public void AddLayer(LayerContainer Layer)
        {
            oLayers.Add(Layer);
        }

        /// <summary>Empties the drawing: its primitives and its layers.</summary>
        public void ClearPrimes()
        {
            oPrimes.Clear();
            oLayers.Clear();
        }

        public RectangleF Limits
        {
            get
            {
                LayerContainer all = new LayerContainer();
                foreach (IDrawItems prime in oPrimes)
                    all.AddPrime(prime);
                foreach (LayerContainer layer in oLayers)
                    foreach (IDrawItems prime in layer.oPrimes)
                        all.AddPrime(prime);
                return all.Limits;
            }
        }

        /// <summary>The ID of the object the container draws.</summary>
        public System.Guid ID;
    }
}
