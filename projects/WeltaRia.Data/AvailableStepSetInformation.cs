namespace WeltaRia.Data
{
    /// <summary>A step set and its steps.</summary>
    public class AvailableStepSetInformation
    {
    }
}
