namespace WeltaRia.Data
{
    /// <summary>An NFRC value of a group.</summary>
    public class NFRCValue2
    {
    }
}
