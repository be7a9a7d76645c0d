using System;
using System.Collections;
using System.Drawing;

namespace ZALDETIA.Controls.RenderControl.Primes
{
    /// <summary>
    /// A named layer of primitives; Limits is the rectangle they cover, grown by AddPrime and
    /// recalculated by PrimeHelper.RecalculateLimits.
    /// </summary>
    [Serializable]
    public partial class LayerContainer
    {
        public string sLayerName = string.Empty;
        public ArrayList oPrimes = new ArrayList();
        public RectangleF Limits = RectangleF.Empty;

        public LayerContainer()
        {
        }

        public LayerContainer(string LayerName)
        {
            sLayerName = LayerName;
        }

        public void AddPrime(IDrawItems Prime)
        {
            RectangleF bounds = Prime.GetThisPrimeBounds();
            Limits = oPrimes.Count == 0 ? bounds : RectangleF.Union(Limits, bounds);
            oPrimes.Add(Prime);
        }

        /// <summary>
        /// A new container with the same name, limits and primitives, in a list of its own.
        /// </summary>
        public LayerContainer GetClone()
        {
            LayerContainer clone = new LayerContainer();
            clone.sLayerName = sLayerName;
            clone.Limits = Limits;
            clone.oPrimes = new ArrayList(oPrimes);
            return clone;
        }

        /// <summary>The layer's color, whether it is hidden, and its place in the drawing order.</summary>
        public Color color;
        public bool Invisible;
        public int DrawOrder;
    }
}
