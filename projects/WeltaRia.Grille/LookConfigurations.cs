namespace WeltaRia
{
    /// <summary>The configurations a look can take.</summary>
    public enum LookConfigurations
    {
        Invalid
    }
}
