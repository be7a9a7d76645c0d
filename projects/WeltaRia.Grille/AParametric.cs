namespace WeltaRia
{
    /// <summary>A parametric shape a PK object draws.</summary>
    public class AParametric
    {
    }
}
