/*
 * Settable fields for one ratio: its ID, name, ratio count, and two int type and configuration
 * codes.
 */
using TormeVex;

namespace WeltaRiaEditor
{
    public class Ratios
    {
        public int RatioID { get; set; }
        public string Name { get; set; }
        public int NumRatios { get; set; }
        public int RatioType { get; set; }
        public int RatioConfiguration { get; set; }
    }
}
