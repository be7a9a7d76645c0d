namespace WeltaRia.Data
{
    /// <summary>The NFRC fields a lookup matches on, as a cache key.</summary>
    public class NFRCQuestionSet
    {
    }
}
