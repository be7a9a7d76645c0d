namespace WeltaRia
{
    /// <summary>An NFRC group of a brand and the rating rows it holds.</summary>
    public class NFRCGroup2
    {
    }
}
