using System;
using System.Collections;
using System.Drawing;

namespace ZALDETIA.Controls.RenderControl.Primes
{
    /// <summary>
    /// A drawing: primitives of its own and its layers. Limits covers both.
    /// </summary>
    [Serializable]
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

        /// <summary>The container's name (a DXF export tells its layers apart by it).</summary>
        public string sName = string.Empty;

        /// <summary>The container, its primitives and its layers, as a string LoadSerialization reads back.</summary>
        public string GetSerialization()
        {
            return ContainerSerialization.Get(this);
        }

        public void LoadSerialization(string Serialization)
        {
            ContainerSerialization.Load(this, Serialization);
        }
    }
}
