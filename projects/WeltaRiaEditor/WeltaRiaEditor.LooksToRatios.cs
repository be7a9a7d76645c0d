/*
 * Links a LookID to a RatioID and carries a name for the pair.
 */
using TormeVex;

namespace WeltaRiaEditor
{
    public class LooksToRatios
    {
        public int LookID { get; set; }
        public int RatioID { get; set; }
        public string Name { get; set; }
    }
}
