/*
 * Settable fields for one base look: its ID, name, window and division counts, and an int
 * configuration code.
 */
using TormeVex;

namespace WeltaRiaEditor
{
    public class BaseLooks
    {
        public int BaseLookID { get; set; }
        public string Name { get; set; }
        public int NumberWindows { get; set; }
        public int NumberDivisions { get; set; }
        public int LookConfiguration { get; set; }
    }
}
