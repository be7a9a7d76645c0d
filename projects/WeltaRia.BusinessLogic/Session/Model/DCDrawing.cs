using System.Collections;

namespace WeltaRia.DrawToContainer
{
    /// <summary>A drawing container: the prime containers of the drawing it shows.</summary>
    public class DCDrawing
    {
        public ArrayList Primes { get; } = new ArrayList();
    }
}
