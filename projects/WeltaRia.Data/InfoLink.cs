using WeltaRia;

namespace WeltaRia.Data
{
    /// <summary>An info link: the page, tool tip and icon a question or tree node links to.</summary>
    public class InfoLink : IInfoLinkEntity
    {
        public string InfoLinkURL { get; set; }
        public string InfoLinkToolTipMessage { get; set; }
        public string InfoLinkIconURL { get; set; }
    }
}
