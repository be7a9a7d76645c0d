namespace WeltaRia.Data
{
    /// <summary>A touch-quote or assessment product.</summary>
    public class AssessmentTQProduct
    {
    }
}
