namespace WeltaRia.BusinessLogic
{
    /// <summary>
    /// The info link shown beside an answer: its icon, tool tip and address.
    /// </summary>
    public class InfoLinkDefaults
    {
        public string InfoLinkIconURL { get; set; }
        public string InfoLinkToolTipMessage { get; set; }
        public string InfoLinkURL { get; set; }
    }
}
