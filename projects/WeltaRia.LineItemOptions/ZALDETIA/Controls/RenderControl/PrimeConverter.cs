// Stand-in for the renderer's prime converter (ZALDETIA.Controls.RenderControl), which the tree
// does not hold: the serialized drawing format is the renderer's, so it yields no primes and
// writes none.
using System.Collections;
using System.IO;

namespace ZALDETIA.Controls.RenderControl
{
    public class PrimeConverter
    {
        public ArrayList ConvertStreamToPrimes(Stream primesStream)
        {
            return new ArrayList();
        }

        /// <summary>The primes in the renderer's serialized form, which it alone knows: an empty stream.</summary>
        public MemoryStream ConvertPrimeToStream(ArrayList primes)
        {
            return new MemoryStream();
        }
    }
}
