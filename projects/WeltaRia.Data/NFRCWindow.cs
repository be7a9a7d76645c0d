namespace WeltaRia.Data
{
    /// <summary>A unit as the NFRC lookup sees it.</summary>
    public class NFRCWindow
    {
    }
}
