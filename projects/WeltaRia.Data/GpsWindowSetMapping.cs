namespace WeltaRia.Data
{
    /// <summary>A guided product selection mapping to a window set.</summary>
    public class GpsWindowSetMapping
    {
    }
}
