/*
 * Pairs a RatioID with a BaseLookID and carries a name for the pair.
 */
using TormeVex;

namespace WeltaRiaEditor
{
    public class BaseLookToRatios
    {
        public int RatioID { get; set; }
        public int BaseLookID { get; set; }
        public string Name { get; set; }
    }
}
