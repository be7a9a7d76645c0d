namespace WeltaRia
{
    /// <summary>Which calculation of the start Ys a configuration asks for.</summary>
    public enum CalculateStartYsVersions
    {
        NotSet,
        OFF,
        V1,
        Actual
    }
}
