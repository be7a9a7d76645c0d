/*
 * One decimal value in a ratio, with its sort Order and the RatioID it belongs to.
 */
using TormeVex;

namespace WeltaRiaEditor
{
    public class RatioValues
    {
        public int RatioValueID { get; set; }
        public decimal Value { get; set; }
        public int Order { get; set; }
        public int RatioID { get; set; }
    }
}
