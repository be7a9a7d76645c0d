namespace WeltaRia
{
    /// <summary>An object that carries an info link: the page, tool tip and icon it links to.</summary>
    public interface IInfoLinkEntity
    {
        string InfoLinkURL { get; set; }
        string InfoLinkToolTipMessage { get; set; }
        string InfoLinkIconURL { get; set; }
    }
}
