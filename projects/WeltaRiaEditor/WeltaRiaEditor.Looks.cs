/*
 * One look with its ID, configuration code, size bounds, names, help text and info-link fields.
 */
using TormeVex;

namespace WeltaRiaEditor
{
    public class Looks
    {
        public int LookID { get; set; }
        public int LookConfiguration { get; set; }
        /// <summary>
        /// The bounds are separate floats; nothing here checks that each minimum stays at or below
        /// its maximum.
        /// </summary>
        public float MinWidth { get; set; }
        public float MaxWidth { get; set; }
        public float MinHeight { get; set; }
        public float MaxHeight { get; set; }
        public string DisplayName { get; set; }
        public string BackendName { get; set; }
        public string HelpImage { get; set; }
        public string HelpDescription { get; set; }
        public string InfoLinkIconURL { get; set; }
        public string InfoLinkToolTipMessage { get; set; }
        public string InfoLinkURL { get; set; }
    }
}
