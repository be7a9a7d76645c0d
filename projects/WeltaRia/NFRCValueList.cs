namespace WeltaRia
{
    /// <summary>The NFRC values of a unit's answers.</summary>
    public class NFRCValueList
    {
    }
}
