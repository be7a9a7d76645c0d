namespace WeltaRia.Data
{
    /// <summary>A work center read from the brand database.</summary>
    public class WorkCenter : AWorkCenter
    {
    }
}
