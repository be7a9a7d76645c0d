// The renderer's prime converter (ZALDETIA.Controls.RenderControl), which the tree does not hold:
// a drawing's prime containers in their binary serialized form (the primes' own) as Base64 text and back, since
// ZALDETIA.PKTesting and WeltaRia.PKTestHarness take a drawing's bytes as UTF-8 text (a PK test keeps its quote line's drawing so).
using System.Collections;
using System.IO;
using System.Runtime.Serialization.Formatters.Binary;

namespace ZALDETIA.Controls.RenderControl
{
    public class PrimeConverter
    {
        /// <summary>The prime containers the stream holds; null when it holds none (no stream, or an empty one), as its callers read "no drawing".</summary>
        public ArrayList ConvertStreamToPrimes(Stream primesStream)
        {
            if (primesStream == null || primesStream.Length == 0)
                return null;
            primesStream.Position = 0;
            return (ArrayList)new BinaryFormatter().Deserialize(new MemoryStream(System.Convert.FromBase64String(new StreamReader(primesStream).ReadToEnd())));
        }

        public MemoryStream ConvertPrimeToStream(ArrayList primes)
        {
            MemoryStream stream = new MemoryStream();
            new BinaryFormatter().Serialize(stream, primes);
            return new MemoryStream(System.Text.Encoding.ASCII.GetBytes(System.Convert.ToBase64String(stream.ToArray())));
        }
    }
}
