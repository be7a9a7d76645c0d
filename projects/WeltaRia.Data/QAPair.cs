namespace WeltaRia.Data
{
    /// <summary>A question and one of its answers.</summary>
    public class QAPair
    {
    }
}
