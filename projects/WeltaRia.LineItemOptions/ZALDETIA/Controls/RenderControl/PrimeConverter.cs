// Stand-in for the renderer's prime converter (ZALDETIA.Controls.RenderControl), which the tree
// does not hold: the serialized drawing format is the renderer's, so it yields no primes.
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
    }
}
