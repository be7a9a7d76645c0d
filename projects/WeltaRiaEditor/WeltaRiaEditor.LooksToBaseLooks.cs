/*
 * Links a look to a base look, storing a BaseLookNumber and a name alongside the two IDs.
 */
using TormeVex;

namespace WeltaRiaEditor
{
    public class LooksToBaseLooks
    {
        public int LookID { get; set; }
        public int BaseLookID { get; set; }
        public int BaseLookNumber { get; set; }
        public string Name { get; set; }
    }
}
